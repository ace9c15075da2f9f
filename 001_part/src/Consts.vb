''' <summary>
''' The web app's constants: settings, list filters, image and style URLs and the page rights.
''' URLs are relative to a page two folders deep (~/editor/xxx/page.aspx).
''' </summary>
Public Class Consts

    Public Class ConfigManager
        ' The same defaults as the system.config rows (HelpersAutoprov.WebConfig).
        Public Const DEFAULT_PAGE_TITLE As String = HelpersAutoprov.WebConfig.DEFAULT_PAGE_TITLE
        Public Const DEFAULT_COUNT_SCHEMES As Integer = HelpersAutoprov.WebConfig.DEFAULT_COUNT_SCHEMES
        Public Const DEFAULT_COUNT_GROUPS As Integer = HelpersAutoprov.WebConfig.DEFAULT_COUNT_GROUPS
        Public Const DEFAULT_COUNT_ACCOUNTS As Integer = HelpersAutoprov.WebConfig.DEFAULT_COUNT_ACCOUNTS
        Public Const DEFAULT_COUNT_AGENTS As Integer = HelpersAutoprov.WebConfig.DEFAULT_COUNT_AGENTS
        Public Const DEFAULT_COUNT_LOGS As Integer = HelpersAutoprov.WebConfig.DEFAULT_COUNT_LOGS
        Public Const DEFAULT_COUNT_ALL_LOGS As Integer = HelpersAutoprov.WebConfig.DEFAULT_COUNT_ALL_LOGS
        Public Const WRITE_DB_LOGS As Boolean = False
        Public Const LICENSING_USE_FORM_2 As Boolean = False
        ''' <summary>Above 0 the master shows the session countdown; 0 loads the auto reloader.</summary>
        Public Const SESSION_TIMEOUT_MINUTES As Integer = 20
    End Class

    ''' <summary>The rights an agent's Rights list holds (show / edit pairs of a page).</summary>
    Public Enum Rights
        Scheme_Show = 21
        Scheme_Edit = 22
        Params_Show = 23
        Params_Edit = 24
        Params_Editor = 25
        Account_Show = 31
        Account_Edit = 32
        Contact_Show = 33
        Contact_Edit = 34
        BrandFile_Show = 35
        BrandFile_Edit = 36
        Logs_Show = 61
        Software_Show = 81
        Software_Edit = 82
        LicenseCalculation_Show = 131
        LicenseCalculation_Edit = 132
    End Enum

    Public Class Filter
        ''' <summary>Account search: field names a column of the credentials (DisplayName, Username) or accounts table.</summary>
        Public Class Accounts
            Public Enum fieldType
                NotSet = 0
                DisplayName = 1
                Username = 2
            End Enum
            Public field As fieldType = fieldType.NotSet
            Public value As String = ""
        End Class

        ''' <summary>Contact search by a field and by a contact group.</summary>
        Public Class Contacts
            Public Enum fieldType
                NotSet = 0
                Name = 1
                PhoneNumber = 2
                Entity = 3
                AccountSlot = 4
            End Enum
            Public field As fieldType = fieldType.NotSet
            Public value As String = ""
            Public group As String = ""
        End Class
    End Class

    Public Class ImportExport
        Public Enum ExportType
            WholeDatabase = 0
        End Enum
    End Class

    Public Class URLs
        Public Class CSS
            Public Const Common As String = "../../css/common.css"
            Public Const Master As String = "../../css/master.css"
            Public Const jQueryUI As String = "../../css/jquery-ui.css"
        End Class

        Public Class Images
            Public Const FolderPath As String = "../../images/"

            Public Class Icons
                Public Class x16
                    Private Const p As String = FolderPath & "x16/"
                    Public Const [true] As String = p & "true.png"
                    Public Const [false] As String = p & "false.png"
                    ''' <summary>Filled with True or False.</summary>
                    Public Const true_false As String = p & "{0}.png"
                    Public Const delete As String = p & "delete.png"
                    Public Const delete_ As String = p & "delete_.png"
                    Public Const download As String = p & "download.png"
                    Public Const params As String = p & "params.png"
                    Public Const params_ As String = p & "params_.png"
                    Public Const paramsEditor As String = p & "paramsEditor.png"
                    Public Const paramsEditor_ As String = p & "paramsEditor_.png"
                    Public Const accounts As String = p & "accounts.png"
                    Public Const accounts_ As String = p & "accounts_.png"
                    Public Const contacts As String = p & "contacts.png"
                    Public Const contacts_ As String = p & "contacts_.png"
                    Public Const logs As String = p & "logs.png"
                    Public Const logs_ As String = p & "logs_.png"
                    Public Const folder As String = p & "folder.png"
                    Public Const folder_ As String = p & "folder_.png"
                    Public Const setup As String = p & "setup.png"
                    Public Const setup_ As String = p & "setup_.png"
                    Public Const stats As String = p & "stats.png"
                    Public Const stats_ As String = p & "stats_.png"
                    Public Const duplicate As String = p & "duplicate.png"
                    Public Const brandX As String = p & "brandX.png"
                    Public Const brand_ As String = p & "brand_.png"
                    Public Const restore As String = p & "restore.png"
                    Public Const sendMessage As String = p & "sendMessage.png"
                    Public Const copy As String = p & "copy.png"
                    Public Const link As String = p & "link.png"
                End Class
                Public Class x32
                    Private Const p As String = FolderPath & "x32/"
                    Public Const duplicate As String = p & "duplicate.png"
                    Public Const logout As String = p & "logout.png"
                    Public Const upload As String = p & "upload.png"
                    ''' <summary>Filled with the language's LCID.</summary>
                    Public Const format_help As String = p & "help_{0}.png"
                End Class
                Public Class x48
                    Private Const p As String = FolderPath & "x48/"
                    Public Const info As String = p & "info.png"
                    Public Const alert As String = p & "alert.png"
                    ''' <summary>Filled with the menu item's name.</summary>
                    Public Const menuIconsFormat As String = p & "menu_{0}.png"
                    Public Const save As String = p & "save.png"
                    Public Const save_ As String = p & "save_.png"
                    Public Const sync As String = p & "sync.png"
                    Public Const sync_ As String = p & "sync_.png"
                    Public Const pdf As String = p & "pdf.png"
                    Public Const link As String = p & "link.png"
                    Public Const link_ As String = p & "link_.png"
                    Public Const software As String = p & "software.png"
                    Public Const gpo As String = p & "gpo.png"
                    Public Const gpo_ As String = p & "gpo_.png"
                    Public Const zip As String = p & "zip.png"
                End Class
            End Class

            Public Class Others
                Public Const favicon As String = FolderPath & "favicon.ico"
                Public Const loading16 As String = FolderPath & "loading16.gif"
                Public Const bgTimer_000 As String = FolderPath & "bgTimer_000.png"
                Public Const bgTimer_033 As String = FolderPath & "bgTimer_033.png"
                Public Const bgTimer_066 As String = FolderPath & "bgTimer_066.png"
                Public Const bgTimer_100 As String = FolderPath & "bgTimer_100.png"
            End Class
        End Class
    End Class

End Class
