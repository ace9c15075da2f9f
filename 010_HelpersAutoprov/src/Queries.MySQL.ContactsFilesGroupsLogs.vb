' Declares the expected column layout of seven tables (contact groups, contacts, files, forms,
' groups, logs and a message editor) and hands each one to SQL2.CheckDBTable. Each private shared
' routine builds a fresh ArrayList of TableField entries in column order and passes it with the
' table name that DB.GetTableName returns for an AutoprovConsts.dbTables value. The routines share
' no state, so they can run in any order. In every list the third TableField argument names the
' field listed just before it, and the first field, GUID, passes an empty string there. Only logs
' runs SQL of its own, two ALTER TABLE statements, before its check.
#Region " Imports "

Imports System.Data.SqlClient
Imports HelpersBrileVia

#End Region

Partial Public Class Queries

#Region " CheckDB "

    Partial Public Class CheckDB
        Private Partial Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Lists nine columns for the contact groups table, from GUID through RoboTimeStamp,
            ''' and checks them against that table.
            ''' </summary>
            Private Shared Sub contact_groups()
                Dim Fields As New ArrayList
                ' GUID heads every list in this class; it is the only entry with an empty
                ' predecessor and the only one whose sixth argument is True.
                Fields.Add(New TableField("GUID", FieldTypes.FieldType_Char_Unicode, "", False, "", True, False))
                Fields.Add(New TableField("ExternGUID", FieldTypes.FieldType_Quote_Unicode, "GUID", False, "", False, False))
                Fields.Add(New TableField("SchemeGUID", FieldTypes.FieldType_Char_Unicode, "ExternGUID", False, "", False, False))
                Fields.Add(New TableField("Persistent", FieldTypes.FieldType_BoolInt, "SchemeGUID", False, "", False, False))
                Fields.Add(New TableField("ReadOnly", FieldTypes.FieldType_BoolInt, "Persistent", False, "", False, False))
                Fields.Add(New TableField("Expanded", FieldTypes.FieldType_BoolInt, "ReadOnly", False, "", False, False))
                Fields.Add(New TableField("Designation", FieldTypes.FieldType_Varchar, "Expanded", False, "", False, False))
                Fields.Add(New TableField("CreatedDate", FieldTypes.FieldType_Date, "Designation", False, "", False, False))
                ' RoboTimeStamp is the only field whose fourth argument is True; every routine but
                ' message_editor ends its list with it.
                Fields.Add(New TableField("RoboTimeStamp", FieldTypes.FieldType_TimeStamp, "CreatedDate", True, "", False, False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), Fields)
            End Sub
            ''' <summary>
            ''' Lists the contact columns in the same chained form. The leading GUID, ExternGUID,
            ''' SchemeGUID, Persistent and ReadOnly columns follow the pattern of contact_groups,
            ''' with GroupGUID inserted after SchemeGUID.
            ''' </summary>
            Private Shared Sub contacts()
                Dim Fields As New ArrayList
                Fields.Add(New TableField("GUID", FieldTypes.FieldType_Char_Unicode, "", False, "", True, False))
                Fields.Add(New TableField("ExternGUID", FieldTypes.FieldType_Quote_Unicode, "GUID", False, "", False, False))
                Fields.Add(New TableField("SchemeGUID", FieldTypes.FieldType_Char_Unicode, "ExternGUID", False, "", False, False))
                ' GroupGUID uses the same Char_Unicode type as the GUID column declared in
                ' contact_groups.
                Fields.Add(New TableField("GroupGUID", FieldTypes.FieldType_Char_Unicode, "SchemeGUID", False, "", False, False))
                Fields.Add(New TableField("Persistent", FieldTypes.FieldType_BoolInt, "GroupGUID", False, "", False, False))
                Fields.Add(New TableField("ReadOnly", FieldTypes.FieldType_BoolInt, "Persistent", False, "", False, False))
                Fields.Add(New TableField("Firstname", FieldTypes.FieldType_Varchar, "ReadOnly", False, "", False, False))
                Fields.Add(New TableField("Lastname", FieldTypes.FieldType_Varchar, "Firstname", False, "", False, False))
                Fields.Add(New TableField("Company", FieldTypes.FieldType_Text_Unicode, "Lastname", False, "", False, False))
                Fields.Add(New TableField("Position", FieldTypes.FieldType_Varchar, "Company", False, "", False, False))
                Fields.Add(New TableField("Email", FieldTypes.FieldType_Text_Unicode, "Position", False, "", False, False))
                Fields.Add(New TableField("WebSite", FieldTypes.FieldType_Text_Unicode, "Email", False, "", False, False))
                Fields.Add(New TableField("Street", FieldTypes.FieldType_Varchar, "WebSite", False, "", False, False))
                ' Zip is declared as FieldType_Int, unlike the Varchar and Text columns around it.
                Fields.Add(New TableField("Zip", FieldTypes.FieldType_Int, "Street", False, "", False, False))
                Fields.Add(New TableField("City", FieldTypes.FieldType_Varchar, "Zip", False, "", False, False))
                Fields.Add(New TableField("Country", FieldTypes.FieldType_Varchar, "City", False, "", False, False))
                Fields.Add(New TableField("SDI", FieldTypes.FieldType_Long, "Country", False, "", False, False))
                Fields.Add(New TableField("Phone1", FieldTypes.FieldType_Varchar, "SDI", False, "", False, False))
                Fields.Add(New TableField("Phone2", FieldTypes.FieldType_Varchar, "Phone1", False, "", False, False))
                Fields.Add(New TableField("Phone3", FieldTypes.FieldType_Varchar, "Phone2", False, "", False, False))
                Fields.Add(New TableField("Phone4", FieldTypes.FieldType_Varchar, "Phone3", False, "", False, False))
                Fields.Add(New TableField("Entity", FieldTypes.FieldType_Varchar, "Phone4", False, "", False, False))
                ' AccountSlot and SDI are the only Long columns in this list.
                Fields.Add(New TableField("AccountSlot", FieldTypes.FieldType_Long, "Entity", False, "", False, False))
                Fields.Add(New TableField("IsPresenceRelevant", FieldTypes.FieldType_BoolInt, "AccountSlot", False, "", False, False))
                Fields.Add(New TableField("Remark", FieldTypes.FieldType_Text_Unicode, "IsPresenceRelevant", False, "", False, False))
                Fields.Add(New TableField("CreatedDate", FieldTypes.FieldType_Date, "Remark", False, "", False, False))
                ' The predecessor chain must stay unbroken: a new column goes between two entries,
                ' and the entry after it must then name the new column as its predecessor.
                Fields.Add(New TableField("RoboTimeStamp", FieldTypes.FieldType_TimeStamp, "CreatedDate", True, "", False, False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), Fields)
            End Sub
            ''' <summary>
            ''' Lists the stored-file columns: name, a BigInt size, the content as a Longblob, then
            ''' the creation date and timestamp.
            ''' </summary>
            Private Shared Sub files()
                Dim Fields As New ArrayList
                Fields.Add(New TableField("GUID", FieldTypes.FieldType_Char_Unicode, "", False, "", True, False))
                Fields.Add(New TableField("SchemeGUID", FieldTypes.FieldType_Char_Unicode, "GUID", False, "", False, False))
                Fields.Add(New TableField("FileName", FieldTypes.FieldType_Varchar, "SchemeGUID", False, "", False, False))
                Fields.Add(New TableField("FileSize", FieldTypes.FieldType_BigInt, "FileName", False, "", False, False))
                ' FileBytes is the only Longblob column in this class, so file contents are held
                ' in the table row itself.
                Fields.Add(New TableField("FileBytes", FieldTypes.FieldType_Longblob, "FileSize", False, "", False, False))
                Fields.Add(New TableField("CreatedDate", FieldTypes.FieldType_Date, "FileBytes", False, "", False, False))
                Fields.Add(New TableField("RoboTimeStamp", FieldTypes.FieldType_TimeStamp, "CreatedDate", True, "", False, False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), Fields)
            End Sub
            ''' <summary>
            ''' Lists the form columns. This table and groups have a Deleted flag in place of
            ''' CreatedDate, with Deleted as RoboTimeStamp's predecessor.
            ''' </summary>
            Private Shared Sub forms()
                Dim Fields As New ArrayList
                Fields.Add(New TableField("GUID", FieldTypes.FieldType_Char_Unicode, "", False, "", True, False))
                Fields.Add(New TableField("isActive", FieldTypes.FieldType_BoolInt, "GUID", False, "", False, False))
                Fields.Add(New TableField("formType", FieldTypes.FieldType_Long, "isActive", False, "", False, False))
                Fields.Add(New TableField("description", FieldTypes.FieldType_Varchar, "formType", False, "", False, False))
                Fields.Add(New TableField("content", FieldTypes.FieldType_Text_Unicode, "description", False, "", False, False))
                ' Width and height are Double columns; positioning is a Long.
                Fields.Add(New TableField("width", FieldTypes.FieldType_Double, "content", False, "", False, False))
                Fields.Add(New TableField("height", FieldTypes.FieldType_Double, "width", False, "", False, False))
                Fields.Add(New TableField("positioning", FieldTypes.FieldType_Long, "height", False, "", False, False))
                Fields.Add(New TableField("Deleted", FieldTypes.FieldType_BoolInt, "positioning", False, "", False, False))
                Fields.Add(New TableField("RoboTimeStamp", FieldTypes.FieldType_TimeStamp, "Deleted", True, "", False, False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), Fields)
            End Sub
            ''' <summary>
            ''' Lists the group columns, including a polling flag, a Long poll index and a free-text
            ''' params column.
            ''' </summary>
            Private Shared Sub groups()
                Dim Fields As New ArrayList
                Fields.Add(New TableField("GUID", FieldTypes.FieldType_Char_Unicode, "", False, "", True, False))
                Fields.Add(New TableField("SchemeGUID", FieldTypes.FieldType_Char_Unicode, "GUID", False, "", False, False))
                Fields.Add(New TableField("active", FieldTypes.FieldType_BoolInt, "SchemeGUID", False, "", False, False))
                Fields.Add(New TableField("description", FieldTypes.FieldType_Varchar, "active", False, "", False, False))
                Fields.Add(New TableField("priorPoll", FieldTypes.FieldType_BoolInt, "description", False, "", False, False))
                Fields.Add(New TableField("pollIndex", FieldTypes.FieldType_Long, "priorPoll", False, "", False, False))
                Fields.Add(New TableField("params", FieldTypes.FieldType_Text_Unicode, "pollIndex", False, "", False, False))
                Fields.Add(New TableField("Deleted", FieldTypes.FieldType_BoolInt, "params", False, "", False, False))
                Fields.Add(New TableField("RoboTimeStamp", FieldTypes.FieldType_TimeStamp, "Deleted", True, "", False, False))
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), Fields)
            End Sub
            ''' <summary>
            ''' Lists the log columns and first adjusts the existing table with two ALTER TABLE
            ''' statements. Each statement sits in its own Try block with an empty Catch, so any
            ''' exception from one is discarded and the next step still runs.
            ''' </summary>
            Private Shared Sub logs()
                ' The table name is resolved once here because the two ALTER statements and the
                ' final check all use it.
                Dim tbln As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_logs)
                Dim Fields As New ArrayList
                Fields.Add(New TableField("GUID", FieldTypes.FieldType_Char_Unicode, "", False, "", True, False))
                Fields.Add(New TableField("schemeGUID", FieldTypes.FieldType_Char_Unicode, "GUID", False, "", False, False))
                ' The predecessor given here is spelled "SchemeGUID", while the field declared
                ' just above is named "schemeGUID".
                Fields.Add(New TableField("accountGUID", FieldTypes.FieldType_Char_Unicode, "SchemeGUID", False, "", False, False))
                Fields.Add(New TableField("reqID", FieldTypes.FieldType_Char_Unicode, "accountGUID", False, "", False, False))
                ' reqLIC is declared Varchar here, and the ALTER below sets it to VARCHAR(255) NOT
                ' NULL DEFAULT ''.
                Fields.Add(New TableField("reqLIC", FieldTypes.FieldType_Varchar, "reqID", False, "", False, False))
                Fields.Add(New TableField("reqLCID", FieldTypes.FieldType_Char_Unicode, "reqLIC", False, "", False, False))
                Fields.Add(New TableField("LicenseKey", FieldTypes.FieldType_Char_Unicode, "reqLCID", False, "", False, False))
                Fields.Add(New TableField("VersionID", FieldTypes.FieldType_Char_Unicode, "LicenseKey", False, "", False, False))
                Fields.Add(New TableField("WindowsUser", FieldTypes.FieldType_Varchar, "VersionID", False, "", False, False))
                Fields.Add(New TableField("LocalIP", FieldTypes.FieldType_Char_Unicode, "WindowsUser", False, "", False, False))
                Fields.Add(New TableField("reqDisplayName", FieldTypes.FieldType_Varchar, "LocalIP", False, "", False, False))
                Fields.Add(New TableField("reqUsername", FieldTypes.FieldType_Varchar, "reqDisplayName", False, "", False, False))
                Fields.Add(New TableField("reqAuthUsername", FieldTypes.FieldType_Varchar, "reqUsername", False, "", False, False))
                Fields.Add(New TableField("reqPassword", FieldTypes.FieldType_Varchar, "reqAuthUsername", False, "", False, False))
                Fields.Add(New TableField("reqIntUsername", FieldTypes.FieldType_Varchar, "reqPassword", False, "", False, False))
                Fields.Add(New TableField("reqIntPassword", FieldTypes.FieldType_Varchar, "reqIntUsername", False, "", False, False))
                ' errorIndex is the only Long column in this table.
                Fields.Add(New TableField("errorIndex", FieldTypes.FieldType_Long, "reqIntPassword", False, "", False, False))
                Fields.Add(New TableField("responseParams", FieldTypes.FieldType_Text_Unicode, "errorIndex", False, "", False, False))
                Fields.Add(New TableField("CreatedDate", FieldTypes.FieldType_Date, "responseParams", False, "", False, False))
                ' This is the only list with both CreatedDate and Deleted; Deleted sits between
                ' CreatedDate and RoboTimeStamp.
                Fields.Add(New TableField("Deleted", FieldTypes.FieldType_BoolInt, "CreatedDate", False, "", False, False))
                Fields.Add(New TableField("RoboTimeStamp", FieldTypes.FieldType_TimeStamp, "Deleted", True, "", False, False))
                Try
                    ' With a table name of "t" this produces "ALTER TABLE t MODIFY reqLIC
                    ' VARCHAR(255) NOT NULL DEFAULT '';". If the statement throws, for example
                    ' because the table does not exist yet, the exception is discarded.
                    Dim SQL As String = String.Format("ALTER TABLE {0} MODIFY {1} {2} NOT NULL DEFAULT '';", tbln, "reqLIC", "VARCHAR(255)")
                    SQL2.ExecuteCommand(SQL)
                Catch ex As Exception
                End Try

                ' Drops an index named reqID and keeps the column, which the field list still holds.
                ' Failure is ignored the same way, so a table without such an index passes through
                ' this step unchanged.
                Try
                    ' Runs after the reqLIC change and before the check, so CheckDBTable sees the
                    ' table with both alterations applied.
                    Dim SQL As String = String.Format("ALTER TABLE {0} DROP INDEX reqID;", tbln)
                    SQL2.ExecuteCommand(SQL)
                Catch ex As Exception
                End Try

                ' The column check comes last, after both ALTER attempts, whether or not either
                ' one succeeded.
                SQL2.CheckDBTable(tbln, Fields)
            End Sub
            ''' <summary>
            ''' Lists the message editor columns: message text, Double width, height and fade-in
            ''' time, Long position and three flags. This is the only list without CreatedDate or
            ''' RoboTimeStamp, so none of its entries has the fourth argument set to True.
            ''' </summary>
            Private Shared Sub message_editor()
                Dim Fields As New ArrayList
                Fields.Add(New TableField("GUID", FieldTypes.FieldType_Char_Unicode, "", False, "", True, False))
                Fields.Add(New TableField("Message", FieldTypes.FieldType_Text_Unicode, "GUID", False, "", False, False))
                Fields.Add(New TableField("Width", FieldTypes.FieldType_Double, "Message", False, "", False, False))
                Fields.Add(New TableField("Height", FieldTypes.FieldType_Double, "Width", False, "", False, False))
                Fields.Add(New TableField("Modal", FieldTypes.FieldType_BoolInt, "Height", False, "", False, False))
                Fields.Add(New TableField("FadeInMS", FieldTypes.FieldType_Double, "Modal", False, "", False, False))
                Fields.Add(New TableField("FormBorder", FieldTypes.FieldType_BoolInt, "FadeInMS", False, "", False, False))
                Fields.Add(New TableField("Position", FieldTypes.FieldType_Long, "FormBorder", False, "", False, False))
                Fields.Add(New TableField("TopMost", FieldTypes.FieldType_BoolInt, "Position", False, "", False, False))
                ' TopMost is last in the chain, so a column appended after it must name TopMost as
                ' its predecessor.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), Fields)
            End Sub
        End Class
    End Class

#End Region

End Class
