''' <summary>
''' Defaults of the system.config "field" rows (Config.CheckFieldRows).
''' </summary>
Public Class WebConfig
    Public Const DEFAULT_PAGE_TITLE As String = "Ninja Autoprovisioning Editor"
    Public Shared ReadOnly DEFAULT_SOFTWARE_FOLDER_PATH As String = INI.AppDataFolder
    Public Const DEFAULT_COUNT_SCHEMES As Integer = 20
    Public Const DEFAULT_COUNT_GROUPS As Integer = 20
    Public Const DEFAULT_COUNT_ACCOUNTS As Integer = 20
    Public Const DEFAULT_COUNT_AGENTS As Integer = 20
    Public Const DEFAULT_COUNT_LOGS As Integer = 20
    Public Const DEFAULT_COUNT_ALL_LOGS As Integer = 20
End Class
