''' <summary>
''' Windows locale identifiers for the five languages the helpers name.
''' </summary>
Public Enum LanguageCodes
    German = 1031
    English = 1033
    French = 1036
    Spanish = 3082
    Italian = 1040
End Enum
