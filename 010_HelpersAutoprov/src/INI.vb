' Keeps the application's settings as XML elements under a NinjaAutoprov root in config.ini in the
' data folder. GetValue reads the element named after a VarTypes member and writes the caller's
' default back when the element or the file cannot be read. SetValue reloads the file on every
' call, rebuilds an empty root when it does not parse, then replaces or appends the element and
' saves. TranslateConfigINI moves settings stored under the uppercase VarTypesOLD names to the new
' names and passes the database connection to SQL2.SaveDbConnections. DefaultValues holds defaults
' that callers can pass to GetValue.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Text
Imports HelpersBrileVia.SQL2
Imports HelpersBrileVia

Public Class INI
    ''' <summary>
    ''' Fallback values for GetValue; the three paths are computed from AppDataFolder and XwcgFolder
    ''' when DefaultValues is first used and then stay fixed.
    ''' </summary>
    Public Class DefaultValues
        Public Const db_type As Integer = 1
        '------------ MYSQL CONN STR -----------
        Public Const mysql_host As String = "localhost"
        Public Const mysql_port As String = "3306"
        Public Const mysql_database As String = "ninja_autoprov"
        Public Const mysql_user As String = "root"
        Public Const mysql_password As String = ""
        Public Const mysql_timeout As String = "300"

        Public Const app_init As String = "1"
        Public Const app_check_db As String = "1"

        Public Shared ReadOnly oledb_file_path As String = Path.Combine(AppDataFolder, "NinjaAutoprov.mdb")
        Public Shared ReadOnly sqlite_database_path As String = Path.Combine(AppDataFolder, "NinjaAutoprov.db3")
        Public Shared ReadOnly apr_template_file_path As String = Path.Combine(XwcgFolder, "xwcg_template.apr")
        Public Const use_crypted_incoming_params As Integer = 1

        Public Const auto_backup As Integer = 0
        Public Const auto_backup_timer As Integer = 0

        Public Const db_backup_enabled As Integer = 1
        Public Const db_backup_timer As Integer = 1440
        Public Const db_backup_max_count As Integer = 10

        '------------ Poll_Counter -----------
        Public Const poll_counter_timer As Integer = 120
    End Class

    ''' <summary>
    ''' The data folder (settings, licence, logs, setups), ending with a path separator: the
    ''' appSettings value "NinjaAutoprovAppData", a relative one taken from the application's base
    ''' folder, or C:\NinjaAutoprovAppData\ when the setting is absent.
    ''' </summary>
    Public Shared ReadOnly Property AppDataFolder As String
        Get
            ' Nothing only when the appSettings key is absent; an empty value still goes through
            ' Path.Combine and yields the base folder itself.
            If pDataFolderSetting Is Nothing Then Return "C:\NinjaAutoprovAppData\"
            ' A rooted setting replaces the base folder, e.g. "D:\Data" stays "D:\Data", while
            ' "Data" under base "C:\app\" becomes "C:\app\Data".
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, pDataFolderSetting)
            ' TrimEnd removes every trailing separator before one is appended, so "Data\" and
            ' "Data" both end as "...\Data\".
            Return folder.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        End Get
    End Property
    ''' <summary>
    ''' Read once, when INI is first used, so a changed setting is not picked up by a running
    ''' process.
    ''' </summary>
    Private Shared ReadOnly pDataFolderSetting As String = System.Configuration.ConfigurationManager.AppSettings("NinjaAutoprovAppData")

    ''' <summary>
    ''' The folder of the APR templates: C:\xwcg\, or the sub-folder "xwcg" of AppDataFolder when
    ''' the data folder is set.
    ''' </summary>
    Public Shared ReadOnly Property XwcgFolder As String
        Get
            ' This fallback does not depend on AppDataFolder; only a configured data folder moves
            ' the templates under it.
            If pDataFolderSetting Is Nothing Then Return "c:\xwcg\"
            Return Path.Combine(AppDataFolder, "xwcg") & Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>
    ''' The file is XML even though it has an .ini extension; GetValue, SetValue and
    ''' TranslateConfigINI all use this path.
    ''' </summary>
    Public Shared Function GetIniFilePath() As String
        Dim strLogFilePath As String = Path.Combine(AppDataFolder, "config.ini")

        Return strLogFilePath
    End Function

    ''' <summary>
    ''' The XPath is the enum member name, e.g. VarTypes.db_backup_timer reads
    ''' /NinjaAutoprov/db_backup_timer; InnerXml returns any markup inside the element as text.
    ''' </summary>
    Public Shared Function GetValue(ByVal varType As VarTypes, ByVal defaultValue As String) As String
        Dim result As String = ""

        Dim xmlDoc As New System.Xml.XmlDocument
        ' With no resolver, the load does not fetch external DTDs or entities.
        xmlDoc.XmlResolver = Nothing
        Try
            Dim iniPath As String = GetIniFilePath()
            xmlDoc.Load(iniPath)

            Dim varName As String = [Enum].GetName(GetType(VarTypes), varType)
            Dim xNode As System.Xml.XmlElement = DirectCast(xmlDoc.DocumentElement.SelectSingleNode("/NinjaAutoprov/" & varName), System.Xml.XmlElement)

            ' Persisting the default means the next read finds the element and returns the stored
            ' text.
            If xNode Is Nothing Then
                SetValue(varType, defaultValue)
                result = defaultValue
            Else
                result = xNode.InnerXml
            End If

        Catch ex As Exception
            ' Any failure here, such as a missing file, bad XML or no root, is handled by SetValue
            ' rebuilding the file; an exception thrown by SetValue itself reaches the caller.
            SetValue(varType, defaultValue)
            result = defaultValue
            ' On this path app_init reports "0" whatever default was passed, although the default
            ' is what gets stored.
            If varType = VarTypes.app_init Then
                result = "0"
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Always returns True; a failure surfaces as an exception instead.
    ''' </summary>
    Public Shared Function SetValue(ByVal varType As VarTypes, ByVal value As String) As Boolean
        Dim xmlDoc As New System.Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Dim iniPath As String = GetIniFilePath()
        Try
            xmlDoc.Load(iniPath)
        Catch ex As Exception
            ' Keeps a copy of the unreadable file as .bkp; a failed copy, for example when the
            ' file does not exist yet, is ignored.
            Try
                File.Copy(iniPath, iniPath & ".bkp", True)
            Catch
            End Try
            File.Delete(iniPath)

            ' Writes a standalone document holding only an empty NinjaAutoprov root, so the reload
            ' below succeeds and the element can be appended.
            Dim xmlTW As New System.Xml.XmlTextWriter(iniPath, System.Text.Encoding.UTF8)
            xmlTW.Formatting = System.Xml.Formatting.Indented
            xmlTW.Indentation = 2
            xmlTW.WriteStartDocument(True)
            xmlTW.WriteStartElement("NinjaAutoprov")
            xmlTW.WriteEndElement()
            xmlTW.WriteEndDocument()
            xmlTW.Close()

            xmlDoc.Load(iniPath)
        End Try

        Dim varElement As System.Xml.XmlElement
        Dim varName As String = [Enum].GetName(GetType(VarTypes), varType)
        Dim xNode As System.Xml.XmlElement = DirectCast(xmlDoc.DocumentElement.SelectSingleNode("/NinjaAutoprov/" & varName), System.Xml.XmlElement)
        If xNode Is Nothing Then
            varElement = xmlDoc.CreateElement(varName)
            ' InnerXml parses the value as XML, so text containing "<" or "&" must be well-formed
            ' markup or this line throws.
            varElement.InnerXml = value

            xmlDoc.DocumentElement.AppendChild(varElement)
        Else
            ' A new element replaces the old one, so any attributes on the old element are
            ' dropped.
            varElement = xmlDoc.CreateElement(varName)
            varElement.InnerXml = value

            xmlDoc.DocumentElement.ReplaceChild(varElement, xNode)
        End If

        xmlDoc.Save(iniPath)

        Return True
    End Function

    ''' <summary>
    ''' Does work only when the old APP_INITIALIZED element is present; an unreadable file or a file
    ''' already in the new format returns at once.
    ''' </summary>
    Public Shared Sub TranslateConfigINI()
        Dim xmlDoc As New System.Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Dim iniPath As String = GetIniFilePath()
        Try
            xmlDoc.Load(iniPath)
        Catch ex As Exception
            Exit Sub
        End Try

        Dim varName As String = [Enum].GetName(GetType(VarTypesOLD), VarTypesOLD.APP_INITIALIZED)
        Dim xNode As System.Xml.XmlElement = DirectCast(xmlDoc.DocumentElement.SelectSingleNode("/NinjaAutoprov/" & varName), System.Xml.XmlElement)

        If xNode Is Nothing Then Exit Sub

        ' Each GetOldNodeValue call also removes the element it reads, so once saved the file no
        ' longer has APP_INITIALIZED and a later call exits early.
        Dim init As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.APP_INITIALIZED)
        Dim dbtype As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.DB_TYPE)
        Dim oledbconnstring As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.MYSQL_CONNECTION_STRING)
        Dim oledbfilepath As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.OLEDB_FILE_PATH)
        Dim apr_template_file_path As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.APR_TEMPLATE_FILE_PATH)
        Dim use_crypted_incoming_params As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.USE_CRYPTED_INCOMING_PARAMS)

        Dim auto_backup As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.AUTO_BACKUP)
        Dim auto_backup_timer As String = GetOldNodeValue(xmlDoc.DocumentElement, VarTypesOLD.AUTO_BACKUP_TIMER)

        ' Must come before the SetValue calls: each one reloads from disk, and without this save
        ' the removals would never reach the file.
        xmlDoc.Save(iniPath)

        SetValue(VarTypes.app_init, "0")
        ' For strings, > "" is true for any non-empty text; empty old values are skipped, and
        ' GetValue later fills in the defaults for those names.
        If apr_template_file_path > "" Then SetValue(VarTypes.apr_template_file_path, apr_template_file_path)
        If use_crypted_incoming_params > "" Then SetValue(VarTypes.use_crypted_incoming_params, use_crypted_incoming_params)

        If auto_backup > "" Then SetValue(VarTypes.auto_backup, auto_backup)
        If auto_backup_timer > "" Then SetValue(VarTypes.auto_backup_timer, auto_backup_timer)

        Dim [cstr] As String = oledbconnstring
        If dbtype > "" Then
            ' When the type is "1", the connection string is built from the old file path; any
            ' other type reuses the old connection string unchanged.
            If dbtype = "1" Then
                [cstr] = SQL2.BuildConnectionString_OLEDB(oledbfilepath)
            End If

            Dim tmp_dbConnections As New ArrayList
            ' A single entry with id 0 and an identifier from Common.NewGUID.
            tmp_dbConnections.Add(New SQL2.DB_Connection(0, Common.NewGUID(32), dbtype, [cstr]))

            SQL2.SaveDbConnections(GetIniFilePath, "NinjaAutoprov", tmp_dbConnections)
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the element is absent or on any error, and removes the element it finds from
    ''' the root; the absolute XPath works from any node in the document.
    ''' </summary>
    Private Shared Function GetOldNodeValue(ByVal xmlRoot As System.Xml.XmlElement, ByVal varType As VarTypesOLD) As String
        Dim result As String = ""

        Try
            Dim varName As String = [Enum].GetName(GetType(VarTypesOLD), varType)
            Dim xNode As System.Xml.XmlElement = DirectCast(xmlRoot.SelectSingleNode("/NinjaAutoprov/" & varName), System.Xml.XmlElement)

            If xNode IsNot Nothing Then
                result = xNode.InnerXml
                xmlRoot.RemoveChild(xNode)
            End If

        Catch ex As Exception
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Member names are the stored element names, so renaming a member hides its stored value and
    ''' GetValue writes the default under the new name; the numbers are not stored.
    ''' </summary>
    Enum VarTypes
        app_init = 1
        app_check_db = 2
        apr_template_file_path = 3
        use_crypted_incoming_params = 4
        auto_backup = 5
        auto_backup_timer = 6
        db_backup_enabled = 7
        db_backup_timer = 8
        db_backup_max_count = 9
        poll_counter_timer = 10
        STARTUP_CONFIGURATION = 11
        STARTUP_VERIFYDATABASE = 12
        ConfigurationDone = 13
        IsSetup = 14
        Service_State = 15
        agentAutoBackupActive = 16
        agentAutoBackupCount = 17
        agentAutoBackupSync = 18
    End Enum

    Enum VarTypesOLD
        APP_INITIALIZED = 1
        DB_TYPE = 2
        MYSQL_CONNECTION_STRING = 3
        OLEDB_FILE_PATH = 4
        SQLITE_DATABASE_PATH = 5
        APR_TEMPLATE_FILE_PATH = 6
        USE_CRYPTED_INCOMING_PARAMS = 7
        AUTO_BACKUP = 8
        AUTO_BACKUP_TIMER = 9
    End Enum
End Class
