' Declares the expected column layout of the ninja tables for two database hosts, with one nested
' class per host (OleDB and SQLite), each inheriting that host's CheckDB helper base. Every table
' method follows the same path: it builds a fresh ArrayList of host-specific TableField
' descriptors, giving each column a name, a FieldTypes value, a default string and flags. It then
' passes that list to HelpersBrileVia.SQL2.CheckDBTable, together with the table name that
' DB.GetTableName resolves from an AutoprovConsts.dbTables value. No state is shared between the
' methods, since each list is local. On SQLite, the CheckDB entry point runs the table methods one
' after another.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Configuration

Partial Public Class Queries
    Partial Public Class CheckDB
        ''' <summary>
        ''' Provides methods to create correct database structure for OleDB host
        ''' </summary>
        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB


            ''' <summary>
            ''' Describes the params table. GUID is the only field passed True in the fourth
            ''' TableField argument, and every other column passes False. The Boolean columns
            ''' default to "0", while lcid and RoboTimeStamp pass an empty default. The params
            ''' column is declared db_MemoHTML rather than db_Text.
            ''' </summary>
            Private Shared Sub params()
                'params table fields definition
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", FieldTypes.db_Text, "", True))
                'SchemeGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", FieldTypes.db_Text, "", False))
                'active
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("active", FieldTypes.db_Boolean, "0", False))
                'some message editor types can have special shop params
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("paramsType", FieldTypes.db_Boolean, "0", False))
                'lcid - association with lcid params
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("lcid", FieldTypes.db_Long_Integer, "", False))
                'messageType - if we load params for 3rd party params we need messageType
                'propagate same params also for agent upload
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("messageType", FieldTypes.db_Integer, "0", False))
                'params
                'cookies can be more as 255 chars first test
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("params", FieldTypes.db_MemoHTML, "", False))
                'Deleted
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Deleted", FieldTypes.db_Boolean, "0", False))
                'RoboTimeStamp
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", FieldTypes.db_Date, "", False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), fields)
            End Sub


            ''' <summary>
            ''' Describes the poll request table. Its first column, LICID, is the one passed True,
            ''' and it is typed db_Memo, unlike the db_Text GUID columns that lead most other tables
            ''' here. PollDate's default is not a literal: it is the string that
            ''' HelpersBrileVia.Common.OleDbDate builds from Date.MinValue with True as its second
            ''' argument, computed each time the method runs.
            ''' </summary>
            Private Shared Sub poll_requests()
                'polls columns
                Dim fields As New ArrayList
                'LICID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("LICID", FieldTypes.db_Memo, "", True))
                'LCID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("LCID", FieldTypes.db_Integer, "0", False))
                'SchemeGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", FieldTypes.db_Text, "", False))
                'AccountGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AccountGUID", FieldTypes.db_Text, "", False))
                'PollDate
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollDate", FieldTypes.db_Date, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), fields)
            End Sub

            ''' <summary>
            ''' Has the same shape as poll_requests, but is keyed by a db_Text GUID. PollActionID
            ''' and AccountGUID are plain text columns, and PollDateLimit takes the same
            ''' Date.MinValue-based default as PollDate.
            ''' </summary>
            Private Shared Sub poll_reload()
                'polls columns
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", FieldTypes.db_Text, "", True))
                'SchemeGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", FieldTypes.db_Text, "", False))

                'PollActionID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollActionID", FieldTypes.db_Text, "", False))
                'AccountGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AccountGUID", FieldTypes.db_Text, "", False))

                'PollDateLimit
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollDateLimit", FieldTypes.db_Date, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), fields)
            End Sub

            ''' <summary>
            ''' Describes poll messages, linking each row through text GUID columns to a message
            ''' editor, scheme, group and account. MessageLevel defaults to "0". Both date columns,
            ''' MessageDateLimit and CreatedDate, use the Date.MinValue-based default string.
            ''' </summary>
            Private Shared Sub poll_messages()
                ' The list is a local variable, so each call starts empty and repeated runs never
                ' accumulate duplicate field entries; columns reach CheckDBTable in the order of
                ' the Add calls.
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", FieldTypes.db_Text, "", True))
                'MessageEditorGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("MessageEditorGUID", FieldTypes.db_Text, "", False))
                'SchemeGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", FieldTypes.db_Text, "", False))
                'GroupGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GroupGUID", FieldTypes.db_Text, "", False))
                'AccountGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("AccountGUID", FieldTypes.db_Text, "", False))
                'PollMessageID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollMessageID", FieldTypes.db_Text, "", False))
                'MessageLevel
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("MessageLevel", FieldTypes.db_Integer, "0", False))

                'MessageDateLimit
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("MessageDateLimit", FieldTypes.db_Date, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                'CreatedDate
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", FieldTypes.db_Date, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), fields)
            End Sub


            ''' <summary>
            ''' Here GUID is db_Memo and carries the True flag. PollCount is db_Integer but passes
            ''' an empty default, where the other integer columns in this file pass "0". CreatedDate
            ''' uses the Date.MinValue-based default, while RoboTimeStamp passes an empty one.
            ''' </summary>
            Private Shared Sub poll_counter()
                'poll counter table fields definition
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", FieldTypes.db_Memo, "", True))
                'SchemeGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("SchemeGUID", FieldTypes.db_Text, "", False))
                'poll count
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("PollCount", FieldTypes.db_Integer, "", False))
                'CreatedDate
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", FieldTypes.db_Date, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                'Robo timestamp
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", FieldTypes.db_Date, "", False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)
            End Sub

            ''' <summary>
            ''' Describes the scheme table, the widest here with 21 columns. fetchUrlSequence is the
            ''' only db_Byte column in the file, and pollTimer is the only numeric column whose
            ''' default is "10" rather than "0". ACSServer uses db_MemoHTML, and validUntil takes
            ''' the Date.MinValue-based default. Adding a column means one more Add before the
            ''' CheckDBTable call, placed where it should sit in the list's order.
            ''' </summary>
            Private Shared Sub schemes()
                'schemes
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", FieldTypes.db_Text, "", True))
                'Description
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Description", FieldTypes.db_Memo, "", False))
                'Active
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("active", FieldTypes.db_Boolean, "0", False))
                'isBrand
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("isBrand", FieldTypes.db_Boolean, "0", False))
                'fetchUrlSequence
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("fetchUrlSequence", FieldTypes.db_Byte, "0", False))
                'phoneId
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("phoneId", FieldTypes.db_Memo, "", False))
                'disablePoll
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("disablePoll", FieldTypes.db_Boolean, "0", False))
                'pollTimer
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("pollTimer", FieldTypes.db_Integer, "10", False))
                'priorPoll
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("priorPoll", FieldTypes.db_Boolean, "0", False))
                'pollIndex
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("pollIndex", FieldTypes.db_Integer, "0", False))
                'brandId
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("brandId", FieldTypes.db_Integer, "0", False))
                'ACSActive
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("ACSActive", FieldTypes.db_Boolean, "0", False))
                'ACSServer
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("ACSServer", FieldTypes.db_MemoHTML, "", False))
                'maxLicences
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("maxLicences", FieldTypes.db_Integer, "0", False))
                'validUntil
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("validUntil", FieldTypes.db_Date, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                'forceDisplayName
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forceDisplayName", FieldTypes.db_Boolean, "0", False))
                'forceUsername
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forceUsername", FieldTypes.db_Boolean, "0", False))
                'forceAuthUsername
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forceAuthUsername", FieldTypes.db_Boolean, "0", False))
                'forcePassword
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("forcePassword", FieldTypes.db_Boolean, "0", False))
                'Deleted
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("Deleted", FieldTypes.db_Boolean, "0", False))
                'RoboTimeStamp
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", FieldTypes.db_Date, "", False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)
            End Sub

            ''' <summary>
            ''' Describes the log table: a text GUID first, agentGUID and dbTable as text,
            ''' callerFunction as db_Memo and sqlQuery as db_MemoHTML. Unlike poll_messages and
            ''' poll_counter, its CreatedDate passes an empty default, the same as RoboTimeStamp.
            ''' </summary>
            Private Shared Sub db_logs()
                'logs
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("GUID", FieldTypes.db_Text, "", True))
                'agentGUID
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("agentGUID", FieldTypes.db_Text, "", False))
                'callerFunction
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("callerFunction", FieldTypes.db_Memo, "", False))
                'dbTable
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("dbTable", FieldTypes.db_Text, "", False))
                'sqlQuery
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("sqlQuery", FieldTypes.db_MemoHTML, "", False))
                'CreatedDate
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("CreatedDate", FieldTypes.db_Date, "", False))
                'RoboTimeStamp
                fields.Add(New HelpersBrileVia.SQL2.OleDB.CheckDB.TableField("RoboTimeStamp", FieldTypes.db_Date, "", False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_db_logs), fields)
            End Sub


        End Class

        ''' <summary>
        ''' Provides methods to create correct database structure for SQLite host
        ''' </summary>
        Partial Private Class SQLite
            Inherits HelpersBrileVia.SQL2.SQLite.CheckDB

            ''' <summary>
            ''' Entry point for the SQLite host: it calls each table method in turn, and each call
            ''' builds its own field list and runs CheckDBTable for one table. The calls are fully
            ''' qualified through Queries.CheckDB.SQLite, so they bind to the SQLite class's members
            ''' even though the OleDB class declares methods with the same names. There is no Try
            ''' block, so an exception from any call ends the sequence and the tables after it are
            ''' not checked. Being Friend, it can be called from elsewhere in the assembly, while
            ''' the table methods stay Private.
            ''' </summary>
            Friend Shared Sub [CheckDB]()
                'ninja
                Queries.CheckDB.SQLite.agents()
                Queries.CheckDB.SQLite.accounts()
                Queries.CheckDB.SQLite.account_credentials()
                Queries.CheckDB.SQLite.app_settings()
                Queries.CheckDB.SQLite.autobackup()
                Queries.CheckDB.SQLite.configuration()
                Queries.CheckDB.SQLite.contact_groups()
                Queries.CheckDB.SQLite.contacts()
                Queries.CheckDB.SQLite.files()
                Queries.CheckDB.SQLite.forms()
                Queries.CheckDB.SQLite.groups()
                Queries.CheckDB.SQLite.logs()
                Queries.CheckDB.SQLite.message_editor()
                Queries.CheckDB.SQLite.messages()
                Queries.CheckDB.SQLite.params()
                Queries.CheckDB.SQLite.poll_requests()
                Queries.CheckDB.SQLite.poll_messages()
                Queries.CheckDB.SQLite.poll_reload()
                Queries.CheckDB.SQLite.poll_counter()
                Queries.CheckDB.SQLite.schemes()
            End Sub

            ''' <summary>
            ''' SQLite configuration table. The SQLite TableField takes a fifth argument, which is
            ''' False for every column in this class, and the fourth argument is True only for the
            ''' first column. Active and Deleted use db_Numeric with "0", where the OleDB tables use
            ''' db_Boolean for such flags. UseCryptedParams is declared db_Text, not numeric.
            ''' </summary>
            Private Shared Sub configuration()
                'configuration table field definitions
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("GUID", FieldTypes.db_Text, "", True, False))
                'Active
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Active", FieldTypes.db_Numeric, "0", False, False))
                'AprTemplatePath
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("AprTemplatePath", FieldTypes.db_Text, "", False, False))
                'DownloadContentType
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("DownloadContentType", FieldTypes.db_Text, "", False, False))
                'DownloadFileName
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("DownloadFileName", FieldTypes.db_Text, "", False, False))
                'UseCryptedParams
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("UseCryptedParams", FieldTypes.db_Text, "", False, False))
                'Deleted
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Deleted", FieldTypes.db_Numeric, "0", False, False))
                'RoboTimeStamp
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("RoboTimeStamp", FieldTypes.db_Date, "", False, False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), fields)
            End Sub

            ''' <summary>
            ''' Unlike the other tables, the column passed True here is SettingType, a db_Numeric
            ''' column defaulting to "0", not a text GUID. SettingName and SettingValue are db_Text,
            ''' while SettingData uses db_NText.
            ''' </summary>
            Private Shared Sub app_settings()
                'app settings table field definitions
                Dim fields As New ArrayList
                'SettingType
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingType", FieldTypes.db_Numeric, "0", True, False))
                'SettingName
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingName", FieldTypes.db_Text, "", False, False))
                'SettingValue
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingValue", FieldTypes.db_Text, "", False, False))
                'SettingData - (small)
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("SettingData", FieldTypes.db_NText, "", False, False))
                'RoboTimeStamp
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("RoboTimeStamp", FieldTypes.db_Date, "", False, False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), fields)
            End Sub

            ''' <summary>
            ''' Agent table for SQLite: GUID comes first with True, followed by the Active and
            ''' IsSuperAdmin flags as db_Numeric defaulting to "0". Salutation is also numeric,
            ''' while Rights and Schemes are free-text columns. CreatedDate takes its default from
            ''' HelpersBrileVia.Common.OleDbDate(Date.MinValue, True) even on the SQLite host, and
            ''' RoboTimeStamp passes an empty default.
            ''' </summary>
            Private Shared Sub agents()
                'agents table field definitions
                Dim fields As New ArrayList
                'GUID
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("GUID", FieldTypes.db_Text, "", True, False))
                'Active
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Active", FieldTypes.db_Numeric, "0", False, False))
                'IsSuperAdmin
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("IsSuperAdmin", FieldTypes.db_Numeric, "0", False, False))
                'Rights - JSON formatted agent rights
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Rights", FieldTypes.db_Text, "", False, False))
                'Schemes
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Schemes", FieldTypes.db_Text, "", False, False))
                'LoginName - used for new user account via batch, etc
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("LoginName", FieldTypes.db_Text, "", False, False))
                'LoginPsw - used for update user account password via batch, etc
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("LoginPsw", FieldTypes.db_Text, "", False, False))
                'Salutation
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Salutation", FieldTypes.db_Numeric, "0", False, False))
                'Firstname
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Firstname", FieldTypes.db_Text, "", False, False))
                'Lastname
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Lastname", FieldTypes.db_Text, "", False, False))
                'Email
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Email", FieldTypes.db_Text, "", False, False))
                'CreatedDate
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("CreatedDate", FieldTypes.db_Date, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False, False))
                'Deleted
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("Deleted", FieldTypes.db_Numeric, "0", False, False))
                'RoboTimeStamp
                fields.Add(New HelpersBrileVia.SQL2.SQLite.CheckDB.TableField("RoboTimeStamp", FieldTypes.db_Date, "", False, False))
                'check table
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), fields)
            End Sub

        End Class
    End Class
End Class
