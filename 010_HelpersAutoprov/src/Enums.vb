Public Class Enums
    Public Enum RegUnregReason
        NotSet = 0
        Register_Manual = 11
        Register_Auto_Trial = 12
        Register_Auto_dalmeTro = 15
        Unregister_Manual = 21
        Unregister_Auto_TrialExpired = 22
        Unregister_Auto_Expired = 23
        Unregister_Auto_LicenseCount = 23
        Unregister_Auto_NoPhoneStatusFound = 23
        Unregister_Auto_Deinstallation = 24

        Validation_Unregister_empty_scheme_guid = 31 'Ha nincs scheme_guid a licensz-leirobol
        Validation_Unregister_empty_computer_id = 32 'Ha nincs computer_id a licensz-leirobol
        Validation_Unregister_empty_license_key = 33 'Ha nincs licensz-kulcs a licenszleirobol
        Validation_Unregister_wrong_license_key = 34
        Validation_Unregister_no_scheme_found_in_db = 34 'Ha az adott sémához nem tartozik licensz-leíró
        Validation_Unregister_expired_scheme = 35 'Ha az adott séma lejárt
        Validation_Unregister_licese_key_does_not_match_to_scheme = 36 'Ha az adott séma licensz-kulcsa nem egyezik meg a kapott licensz-kulccsal
        Validation_Unregister_no_phone_registered = 37 'Ha a komp. ID-hoz nincs regisztrált telefon
        Validation_Unregister_phone_deregistered = 38 'Ha a MAC cím deregisztrált (Inactive)
        Validation_Unregister_phone_banned = 39 'Ha a MAC cím banned
    End Enum

    Public Enum ResponseValidateStatus
        NOK = 0
        OK = 1
    End Enum

    ''' <summary>
    ''' Member names are matched case-insensitively against the text after "=" in skip-list entries,
    ''' so renaming a member stops stored entries with the old name from being recognised.
    ''' </summary>
    Public Enum SkipListValue
        NotSet = 0
        Always = 1
        Never = 2
        Exists = 3
        NoExists = 4
        DefaultValue = 5  'Ha a default "Exists", akkor NEM KERÜL FEL! (ExistsDefault érték)
    End Enum
End Class
