' Declares, for nine SQLite tables, the columns each one is expected to hold, and hands each
' layout to the shared CheckDBTable helper. Every private shared sub follows the same path: build
' a fresh ArrayList of TableField entries (name, field type, default text and two flags), then
' pass it with the table's name, which DB.GetTableName resolves from an AutoprovConsts.dbTables
' value. The subs share no state and need no call order. Each table's column list, and its
' position in the ArrayList, lives only in its own sub.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports BrileVia.Lists
Imports HelpersBrileVia

Partial Public Class Queries

    Partial Public Class CheckDB

        Partial Private Class SQLite
            Inherits HelpersBrileVia.SQL2.SQLite.CheckDB

            ''' <summary>
            ''' Column layout for the logs table: request identifiers, client details, credentials,
            ''' an error index and the response parameters, plus the Deleted and RoboTimeStamp
            ''' columns that the messages, params and schemes layouts also end with.
            ''' </summary>
            Private Shared Sub logs()
                Dim fields As New ArrayList
                ' GUID is the only field here with True as the fourth argument; every sub marks
                ' just its first field this way.
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("schemeGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("accountGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqLIC", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqLCID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("LicenseKey", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("VersionID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("windowsUser", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("LocalIP", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqDisplayName", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqUsername", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqAuthUsername", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqPassword", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqIntUsername", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("reqIntPassword", FieldTypes.ftString, "", False, False))
                ' Integer columns take their default as text, so "0" here is a string that
                ' CheckDBTable receives as-is.
                fields.Add(New TableField("errorIndex", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("responseParams", FieldTypes.ftString, "", False, False))
                ' New Date is the DateTime default value (its minimum), so the default stored for
                ' CreatedDate is that value as formatted by Common.OleDbDate with its second
                ' argument True.
                fields.Add(New TableField("CreatedDate", FieldTypes.ftDate, Common.OleDbDate(New Date, True), False, False))
                fields.Add(New TableField("Deleted", FieldTypes.ftInteger, "0", False, False))
                ' RoboTimeStamp carries empty default text, unlike CreatedDate, which gets the
                ' formatted DateTime default.
                fields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate, "", False, False))

                ' The table name is resolved through DB.GetTableName rather than written
                ' literally, so the layout above is checked against whatever name that lookup
                ' returns.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_logs), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the message editor table; apart from GUID and the Message text,
            ''' every column is an integer.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("Message", FieldTypes.ftString, "", False, False))
                ' Width and Height are the only columns in this file with defaults other than "0",
                ' "10" or empty: 300 and 200.
                fields.Add(New TableField("Width", FieldTypes.ftInteger, "300", False, False))
                fields.Add(New TableField("Height", FieldTypes.ftInteger, "200", False, False))
                fields.Add(New TableField("Modal", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("FadeInMS", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("FormBorder", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("Position", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("TopMost", FieldTypes.ftInteger, "0", False, False))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the messages table, where the message body is held as text in
            ''' messageXML.
            ''' </summary>
            Private Shared Sub messages()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("active", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("messageType", FieldTypes.ftInteger, "0", False, False))
                ' LCID is a string column here, whereas poll_requests declares its LCID as an
                ' integer.
                fields.Add(New TableField("LCID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("messageId", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("messageXML", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("Deleted", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate, "", False, False))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the params table, linked to a scheme through the SchemeGUID text
            ''' column, with the parameter payload held in the params string column.
            ''' </summary>
            Private Shared Sub params()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("active", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("paramsType", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("lcid", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("messageType", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("params", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("Deleted", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate, "", False, False))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_params), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the poll requests table; it has no GUID column and no Deleted or
            ''' RoboTimeStamp columns.
            ''' </summary>
            Private Shared Sub poll_requests()
                Dim fields As New ArrayList
                ' LICID takes the place GUID holds in the other layouts: first in the list and the
                ' only field with the fourth argument True.
                fields.Add(New TableField("LICID", FieldTypes.ftString, "", True, False))
                ' This integer column is given empty default text, where most integer columns in
                ' this file default to "0".
                fields.Add(New TableField("LCID", FieldTypes.ftInteger, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("AccountGUID", FieldTypes.ftString, "", False, False))
                ' PollDate defaults to the same formatted DateTime default value used for the
                ' other date columns that have a default.
                fields.Add(New TableField("PollDate", FieldTypes.ftDate, Common.OleDbDate(New Date, True), False, False))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_requests), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the poll reload table: a scheme, an action ID, an account and a
            ''' PollDateLimit date column.
            ''' </summary>
            Private Shared Sub poll_reload()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("PollActionID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("AccountGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("PollDateLimit", FieldTypes.ftDate, Common.OleDbDate(New Date, True), False, False))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_reload), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the poll messages table, which links a message editor entry, a
            ''' scheme, a group and an account by their GUID strings.
            ''' </summary>
            Private Shared Sub poll_messages()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("MessageEditorGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("SchemeGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("GroupGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("AccountGUID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("PollMessageID", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("MessageLevel", FieldTypes.ftInteger, "0", False, False))
                ' Both date columns here default to the formatted DateTime default value, so a row
                ' that leaves out MessageDateLimit gets the minimum date, not the empty default
                ' text RoboTimeStamp has elsewhere.
                fields.Add(New TableField("MessageDateLimit", FieldTypes.ftDate, Common.OleDbDate(New Date, True), False, False))
                fields.Add(New TableField("CreatedDate", FieldTypes.ftDate, Common.OleDbDate(New Date, True), False, False))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_messages), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the poll counter table, which holds one PollCount per row, keyed
            ''' by GUID and tied to a scheme.
            ''' </summary>
            Private Shared Sub poll_counter()
                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("SchemeGUID", FieldTypes.ftString, "", False, False))
                ' PollCount, like LCID in poll_requests, is an integer column declared with empty
                ' default text.
                fields.Add(New TableField("PollCount", FieldTypes.ftInteger, "", False, False))
                fields.Add(New TableField("CreatedDate", FieldTypes.ftDate, Common.OleDbDate(New Date, True), False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate, "", False, False))

                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_poll_counter), fields)
            End Sub

            ''' <summary>
            ''' Column layout for the schemes table, the widest here after logs, mixing polling
            ''' settings, brand and ACS settings, a licence limit, an expiry date and four force
            ''' flags.
            ''' </summary>
            Private Shared Sub schemes()

                Dim fields As New ArrayList
                fields.Add(New TableField("GUID", FieldTypes.ftString, "", True, False))
                fields.Add(New TableField("Description", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("active", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("isBrand", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("fetchUrlSequence", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("phoneId", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("disablePoll", FieldTypes.ftInteger, "0", False, False))
                ' pollTimer is the only column in this file that defaults to 10.
                fields.Add(New TableField("pollTimer", FieldTypes.ftInteger, "10", False, False))
                fields.Add(New TableField("priorPoll", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("pollIndex", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("brandId", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("ACSActive", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("ACSServer", FieldTypes.ftString, "", False, False))
                fields.Add(New TableField("maxLicences", FieldTypes.ftInteger, "0", False, False))
                ' validUntil defaults to the formatted DateTime default value, the same value used
                ' for the other defaulted date columns.
                fields.Add(New TableField("validUntil", FieldTypes.ftDate, Common.OleDbDate(New Date, True), False, False))
                fields.Add(New TableField("forceDisplayName", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("forceUsername", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("forceAuthUsername", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("forcePassword", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("Deleted", FieldTypes.ftInteger, "0", False, False))
                fields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate, "", False, False))

                ' Passes the nineteen scheme columns in the order they were added to the
                ' ArrayList.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), fields)
            End Sub

        End Class

    End Class

End Class
