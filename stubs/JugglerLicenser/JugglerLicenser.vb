' Stand-in for JugglerLicenser, the maker's licence-code generator used by HelpersSoldeTia.KeysLicense
' (not served here). The module bit positions are kept so the caller can build its module sum, but the
' generator always refuses: no licence key is ever made here.
Namespace Global.JugglerLicenser

    ''' <summary>Bit positions (0..31) of the licensed modules in a licence code.</summary>
    Public Enum LicModules
        Basic = 0
        Juggler = 1
        Pro = 2
        CTI = 3
        TAPI = 4
        OutlookPlugin = 5
        P2PEncryption = 6
        DesktopSharing = 7
        Codec1080 = 8
        VideoCodec1001 = 9
        VideoCodec1002 = 10
        IsTrialLicense = 11
    End Enum

    Public Module Licenser
        ''' <summary>Always throws: the key scheme is the maker's and is not rebuilt.</summary>
        Public Function GenerateLicenseCode(moduleBits As UInteger, publicKey As String) As String
            Throw New NotSupportedException(String.Format("No licence code is generated here (modules {0}).", moduleBits))
        End Function
    End Module

End Namespace
