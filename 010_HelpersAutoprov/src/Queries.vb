' Makes sure the database tables exist and seeds starter data when they are empty. CheckDbTables
' reads the backend type from SQL2.GetDbType and passes control to that backend's CheckDB. On the
' MySQL path, one routine per table builds an ordered list of column definitions and hands it to
' SQL2.CheckDBTable. On a primary server, CheckDbTables then looks for an import file if the
' schemes, params and messages tables are all empty, and exposes the result through two shared
' properties. It also copies credential columns from existing accounts into the credentials table.
' CheckDefaultConfig and CheckDefaultAgent are separate entry points that each insert one row when
' their table holds no row with Deleted=0.
Imports System.Data.SqlClient
Imports HelpersBrileVia
Imports System.Web
Imports HelpersAutoprov.XLicense.Enums


Partial Public Class Queries

    Partial Public Class CheckDB

        ''' <summary>
        ''' Shared flag, set only by CheckBasicConfiguration and only ever to True. Nothing here
        ''' resets it, so once an import file has been found it stays True for the life of the
        ''' process.
        ''' </summary>
        Private Shared pImportBaseConfiguration As Boolean
        Public Shared ReadOnly Property ImportBaseConfiguration As Boolean
            Get
                Return pImportBaseConfiguration
            End Get
        End Property

        ''' <summary>
        ''' Holds the bytes of the import file. It stays Nothing until CheckBasicConfiguration reads
        ''' a file with at least one byte, and it is assigned together with
        ''' pImportBaseConfiguration.
        ''' </summary>
        Private Shared pBaseConfigurationData As Byte()
        Public Shared ReadOnly Property BaseConfigurationData As Byte()
            Get
                Return pBaseConfigurationData
            End Get
        End Property

        ''' <summary>
        ''' Always returns True, whatever the schema and credential steps do. useInternRequest
        ''' reaches only the MySQL branch. For a database type that no Case matches, no schema check
        ''' runs, but a primary server still does the configuration and credential steps.
        ''' </summary>
        Public Shared Function CheckDbTables(serverType As ServerType, useInternRequest As Boolean) As Boolean
            Dim dbtype = SQL2.GetDbType()
            Select Case dbtype
                Case SQL2.dbTypes.MySQL_SERVER
                    MySQL.CheckDB(useInternRequest)
                Case SQL2.dbTypes.SQL_SERVER_ODBC
                    OleDB.CheckDB()
                Case SQL2.dbTypes.SQLITE
                    SQLite.CheckDB()
            End Select

            'check basic configuration
            If (serverType = ServerType.Primary) Then
                ' Runs after the schema check, so the tables it counts have already been checked.
                ' The import path comes from HttpContext.Current.Request, so when those tables are
                ' empty this needs an active web request.
                CheckBasicConfiguration()

                'update all account credentials in the new account_credenials table
                UpdateAccountCredentials()
            End If

            Return True
        End Function

        ''' <summary>
        ''' Adds up the row counts of the three tables and looks for an import file only when the
        ''' total is zero. For example, counts 0, 0 and 0 give 0 and the file is checked, while 0, 5
        ''' and 0 give 5 and the check is skipped. Existing data is therefore never flagged for
        ''' import.
        ''' </summary>
        Private Shared Sub CheckBasicConfiguration()
            Dim asCheckTables As AutoprovConsts.dbTables()
            asCheckTables = {AutoprovConsts.dbTables.ninja_schemes, AutoprovConsts.dbTables.ninja_params, _
                             AutoprovConsts.dbTables.ninja_messages}

            Dim cntEntries = 0
            For Each checkTable As AutoprovConsts.dbTables In asCheckTables
                cntEntries += SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(checkTable))
            Next

            If cntEntries = 0 Then
                'no entries, check if there is a base configuration
                Dim importFilename As String = _
                    IO.Path.Combine(HttpContext.Current.Request.PhysicalApplicationPath, "App_Data", "base_configuration.bin")
                ' The file sits under App_Data below the application's physical path.
                Dim importData = InOut.FileToByteArray("", importFilename)
                ' A missing or empty file leaves both shared values as they were, so callers see
                ' ImportBaseConfiguration still False.
                If importData IsNot Nothing AndAlso importData.Length > 0 Then
                    pImportBaseConfiguration = True
                    pBaseConfigurationData = importData
                End If
            End If
        End Sub

        ''' <summary>
        ''' Loads both tables in full and, for each account that has no credentials row yet,
        ''' prepares one row with CredentialsIndex 0. That row copies the account's DisplayName,
        ''' Username, AuthUsername and Password. Returns False when there is nothing to add, as well
        ''' as when saving fails, and CheckDbTables ignores the result. A second run finds the rows
        ''' already saved and adds no duplicates.
        ''' </summary>
        Private Shared Function UpdateAccountCredentials() As Boolean
            Dim success As Boolean = False

            Dim tableAccounts = String.Format(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts))
            Dim tableCredentials = String.Format(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials))

            Dim dtAccounts = SQL2.SELECT_FROM_TABLE(tableAccounts)
            Dim dtCredentials = SQL2.SELECT_FROM_TABLE(tableCredentials)

            Dim addEntries As New ArrayList

            For Each dtrAccounts As DataRow In dtAccounts.Rows
                ' Builds a DataTable.Select filter with the GUID inside single quotes. An account
                ' with GUID abc gives AccountGUID='abc', and zero matches means the account still
                ' needs a credentials row.
                If dtCredentials.Select(String.Format("AccountGUID='{0}'", dtrAccounts.Item("GUID"))).Length = 0 Then
                    ' The test is on the columns of the loaded accounts table. If any one of the
                    ' four is missing, no account is copied and nothing is saved.
                    If dtAccounts.Columns.Contains("DisplayName") And _
                        dtAccounts.Columns.Contains("Username") And _
                        dtAccounts.Columns.Contains("AuthUsername") And _
                        dtAccounts.Columns.Contains("Password") Then

                        Dim fVals As New ArrayList
                        fVals.Add(New SQL2.FieldValue("AccountGUID", dtrAccounts.Item("GUID")))
                        ' Every copied account becomes credential set 0, the first index for that
                        ' account.
                        fVals.Add(New SQL2.FieldValue("CredentialsIndex", 0))
                        fVals.Add(New SQL2.FieldValue("DisplayName", dtrAccounts.Item("DisplayName")))
                        fVals.Add(New SQL2.FieldValue("Username", dtrAccounts.Item("Username")))
                        fVals.Add(New SQL2.FieldValue("AuthUsername", dtrAccounts.Item("AuthUsername")))
                        fVals.Add(New SQL2.FieldValue("Password", dtrAccounts.Item("Password")))
                        addEntries.Add(fVals)
                    End If
                End If
            Next

            If addEntries.Count > 0 Then
                ' Saves every collected row in one call, with GUID as the key column of type
                ' String. The field lists built above carry no GUID value of their own.
                success = SQL2.SaveMultiRow(tableCredentials, addEntries, "GUID", GetType(String))
            End If

            Return success
        End Function

        ''' <summary>
        ''' Not called from CheckDbTables, so the caller decides when it runs. Only rows with
        ''' Deleted=0 are counted. A table holding only two rows with Deleted=1 still counts 0 and
        ''' gets one new row beside them.
        ''' </summary>
        Public Shared Sub CheckDefaultConfig()
            Dim tableConfig = _
               DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration)
            Dim cntConfig = SQL2.SELECT_COUNT_FROM_TABLE(tableConfig, "Deleted=0")
            If cntConfig = 0 Then
                Dim fValsConfig As New ArrayList
                ' A fresh GUID serves as both the GUID field and the key passed to SaveRow, so the
                ' two always match.
                Dim guidConfig As String = Common.NewGUID
                fValsConfig.Add(New SQL2.FieldValue("GUID", guidConfig))
                fValsConfig.Add(New SQL2.FieldValue("active", 1))
                ' The template path comes from INI.DefaultValues rather than a literal, so
                ' changing that default changes what is seeded.
                fValsConfig.Add(New SQL2.FieldValue("AprTemplatePath", INI.DefaultValues.apr_template_file_path))
                fValsConfig.Add(New SQL2.FieldValue("DownloadContentType", "application/apr"))
                fValsConfig.Add(New SQL2.FieldValue("DownloadFileName", "key.apr"))
                fValsConfig.Add(New SQL2.FieldValue("UseCryptedParams", 1))

                SQL2.SaveRow(tableConfig, fValsConfig, "GUID", guidConfig)
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as CheckDefaultConfig, for the agents table. The row sets Deleted to 0
        ''' explicitly, so the next call counts it and inserts nothing more.
        ''' </summary>
        Public Shared Sub CheckDefaultAgent()
            'SuperAdmin anlegen
            Dim tableAgents = DB.GetTableName(AutoprovConsts.dbTables.ninja_agents)
            Dim cntAgents = SQL2.SELECT_COUNT_FROM_TABLE(tableAgents, "Deleted=0")
            ' Runs only while no agent has Deleted=0. If every agent is soft-deleted, a new
            ' super-admin row is inserted.
            If cntAgents = 0 Then
                Dim fValsAgents As New ArrayList
                Dim guidAgents As String = Common.NewGUID
                fValsAgents.Add(New SQL2.FieldValue("GUID", guidAgents))
                fValsAgents.Add(New SQL2.FieldValue("active", 1))
                fValsAgents.Add(New SQL2.FieldValue("isSuperAdmin", 1))
                fValsAgents.Add(New SQL2.FieldValue("Rights", ""))
                fValsAgents.Add(New SQL2.FieldValue("Schemes", ""))
                fValsAgents.Add(New SQL2.FieldValue("LoginName", "1"))
                fValsAgents.Add(New SQL2.FieldValue("LoginPsw", "1"))
                fValsAgents.Add(New SQL2.FieldValue("Salutation", 0))
                fValsAgents.Add(New SQL2.FieldValue("Firstname", "Super"))
                fValsAgents.Add(New SQL2.FieldValue("Lastname", "Admin"))
                fValsAgents.Add(New SQL2.FieldValue("Email", "superadmin@mydomain.com"))
                fValsAgents.Add(New SQL2.FieldValue("Deleted", 0))

                SQL2.SaveRow(tableAgents, fValsAgents, "GUID", guidAgents)
            End If
        End Sub

        Partial Private Class MySQL
            Inherits SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Runs one table routine after another, each checking a single table. useInternRequest
            ''' is passed to ninja_keys_license_codes and also decides whether the request tables
            ''' below are checked at all.
            ''' </summary>
            Friend Shared Sub CheckDB(useInternRequest As Boolean)
                agents()
                accounts()
                account_credentials()
                app_settings()
                autobackup()
                configuration()
                contact_groups()
                contacts()
                files()
                forms()
                groups()
                logs()
                message_editor()
                messages()
                params()
                poll_requests()
                poll_messages()
                poll_reload()
                poll_counter()
                poll_incoming()
                schemes()
                db_logs()

                'xwcg
                ninja_keys_license_codes(useInternRequest)
                ninja_keys_license_codes_phoneids()
                ninja_keys_license_codes_params()
                ninja_keys_license_codes_logs()

                ' When the flag is False these request tables are not checked, and this code
                ' leaves any that already exist untouched.
                If (useInternRequest) Then
                    ninja_keys_request_customers()
                    ninja_keys_request_license()
                    ninja_keys_request_license_history()
                    ninja_keys_request_license_calculation()
                    ninja_keys_request_license_calculation_updates()
                    ninja_keys_request_license_calculation_cancellations()
                    ninja_keys_request_license_calculation_hardcopy()
                End If
            End Sub

            ''' <summary>
            ''' Each TableField gets a column name, a type and, third, the name of the field listed
            ''' just before it, which chains the columns in order. The first field gets an empty
            ''' string. Here, as in agents and accounts, GUID passes True in the last position and
            ''' RoboTimeStamp passes True fourth. Keep the chain intact when inserting a column.
            ''' </summary>
            Private Shared Sub configuration()
                Dim addFields As New ArrayList
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "", False, , True))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Active", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "GUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("AprTemplatePath", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "Active"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("DownloadContentType", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "AprTemplatePath"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("DownloadFileName", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "DownloadContentType"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("UseCryptedParams", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "DownloadFileName"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "UseCryptedParams"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldTypes.Date_Time, "Deleted", True))

                ' The list is handed over in declaration order together with the table name that
                ' DB.GetTableName resolves.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), addFields)

            End Sub

            ''' <summary>
            ''' Has no GUID column. SettingType comes first with 0 in fifth place and True last, the
            ''' position GUID fills in the other tables. Here SettingData, not RoboTimeStamp,
            ''' carries True in fourth place.
            ''' </summary>
            Private Shared Sub app_settings()
                Dim addFields As New ArrayList
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingType", SQL2.MySQL.CheckDB.FieldTypes.Number_Integer, "", , 0, True))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingName", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "SettingType"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingValue", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "SettingName"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("SettingData", SQL2.MySQL.CheckDB.FieldTypes.Binary_Large, "SettingValue", True))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldTypes.Date_Time, "SettingData"))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), addFields)

            End Sub

            ''' <summary>
            ''' Its columns match the fields CheckDefaultAgent writes, including IsSuperAdmin,
            ''' LoginName, LoginPsw and Deleted, so a rename here must be mirrored there.
            ''' </summary>
            Private Shared Sub agents()
                Dim addFields As New ArrayList
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "", False, , True))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Active", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "GUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("IsSuperAdmin", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "Active"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Rights", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "IsSuperAdmin"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Schemes", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "Rights"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("LoginName", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "Schemes"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("LoginPsw", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "LoginName"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Salutation", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "LoginPsw"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Firstname", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "Salutation"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Lastname", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "Firstname"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Email", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "Lastname"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", SQL2.MySQL.CheckDB.FieldTypes.Date_Only, "Email"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "CreatedDate"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldTypes.Date_Time, "Deleted", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), addFields)

            End Sub

            ''' <summary>
            ''' UpdateAccountCredentials reads this table's GUID column to match accounts to
            ''' credentials. The DisplayName, Username, AuthUsername and Password columns it copies
            ''' are not in this list.
            ''' </summary>
            Private Shared Sub accounts()
                Dim addFields As New ArrayList
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "", False, , True))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("SchemeGUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "GUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("GroupGUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "SchemeGUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("active", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "GroupGUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("description", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "active"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("pollIndex", SQL2.MySQL.CheckDB.FieldTypes.Number_BigInteger, "description"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("intUsername", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "pollIndex"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("intPassword", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "intUsername"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("pcInfo", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "intPassword"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("CostUnit", SQL2.MySQL.CheckDB.FieldTypes.Text_Unlimited, "pcInfo"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Deleted", SQL2.MySQL.CheckDB.FieldTypes.Boolean_0_1, "CostUnit"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldTypes.Date_Time, "Deleted", True))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), addFields)

            End Sub

            ''' <summary>
            ''' These columns are exactly the ones UpdateAccountCredentials writes, plus GUID and
            ''' RoboTimeStamp. Unlike most tables here, RoboTimeStamp passes no fourth argument.
            ''' </summary>
            Private Shared Sub account_credentials()
                Dim addFields As New ArrayList
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "", False, , True))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("AccountGUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "GUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("CredentialsIndex", SQL2.MySQL.CheckDB.FieldTypes.Number_BigInteger, "AccountGUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("DisplayName", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "CredentialsIndex"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Username", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "DisplayName"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("AuthUsername", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "Username"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("Password", SQL2.MySQL.CheckDB.FieldTypes.Text_Mittel, "AuthUsername"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("RoboTimeStamp", SQL2.MySQL.CheckDB.FieldTypes.Date_Time, "Password"))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), addFields)

            End Sub

            ''' <summary>
            ''' Holds only counters and a creation date, with no Deleted or RoboTimeStamp column,
            ''' unlike the other GUID-keyed tables here.
            ''' </summary>
            Private Shared Sub autobackup()
                Dim addFields As New ArrayList
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("GUID", SQL2.MySQL.CheckDB.FieldTypes.Text_64, "", False, , True))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("DataLength", SQL2.MySQL.CheckDB.FieldTypes.Number_Integer, "GUID"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("CntTables", SQL2.MySQL.CheckDB.FieldTypes.Number_Integer, "DataLength"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("CntRows", SQL2.MySQL.CheckDB.FieldTypes.Number_Integer, "CntTables"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("CntErrors", SQL2.MySQL.CheckDB.FieldTypes.Number_Integer, "CntRows"))
                addFields.Add(New SQL2.MySQL.CheckDB.TableField("CreatedDate", SQL2.MySQL.CheckDB.FieldTypes.Date_Only, "CntErrors"))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), addFields)
            End Sub

        End Class

    End Class

End Class
