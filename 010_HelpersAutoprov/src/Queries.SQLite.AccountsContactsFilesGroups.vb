' Declares the expected column layout of eight SQLite tables and has each one checked against the
' database. Each shared sub builds its own list of TableField descriptors (column name, field
' type, default text and two flags), resolves the table's name through DB.GetTableName from an
' AutoprovConsts.dbTables member, and passes both to SQL2.CheckDBTable. The subs share no state,
' so each table's check stands alone. To change a table's expected columns, edit the TableField
' lines of its sub.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports HelpersBrileVia


Partial Public Class Queries

    Partial Public Class CheckDB

        Partial Private Class SQLite
            Inherits SQL2.SQLite.CheckDB
#Region "CheckDBGenerated"

            ''' <summary>
            ''' Describes the accounts table with twelve columns; as in every sub here, GUID is the
            ''' only column whose first flag is True, and the second flag is False throughout. The
            ''' numeric columns active, pollIndex and Deleted carry the default text "0", while
            ''' RoboTimeStamp is a date column with an empty default.
            ''' </summary>
            Private Shared Sub accounts()
                ' The list is named tables but holds the column descriptors of a single table.
                ' Because ArrayList is untyped, the compiler does not check what is added; every
                ' entry in this file is a TableField.
                Dim tables As New ArrayList()

                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("SchemeGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("GroupGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("active", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("description", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("pollIndex", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("intUsername", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("intPassword", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("pcInfo", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("CostUnit", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Deleted", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("RoboTimeStamp", FieldTypes.date, "", False, False))

                ' The table name comes from DB.GetTableName applied to an enum member rather than
                ' from a literal string, so the physical name is resolved in one place for all
                ' eight checks.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), tables)
            End Sub
            ''' <summary>
            ''' Describes the credentials table with eight columns. It holds an AccountGUID text
            ''' column and a numeric CredentialsIndex that defaults to "0", alongside several text
            ''' columns with empty defaults.
            ''' </summary>
            Private Shared Sub account_credentials()
                Dim tables As New ArrayList()

                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("AccountGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("CredentialsIndex", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("DisplayName", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Username", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("AuthUsername", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Password", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("RoboTimeStamp", FieldTypes.date, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), tables)
            End Sub
            ''' <summary>
            ''' Describes the autobackup table with six columns. Its four numeric counters have an
            ''' empty default text, unlike the "0" used for numeric columns in accounts.
            ''' </summary>
            Private Shared Sub autobackup()
                Dim tables As New ArrayList()

                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("DataLength", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("CntTables", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("CntRows", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("CntErrors", FieldTypes.numb, "", False, False))
                ' This default is not a literal: it is computed from
                ' Common.OleDbDate(DateTime.MinValue, True) each time the sub runs, and the same
                ' expression is used for CreatedDate in files.
                tables.Add(New TableField("CreatedDate", FieldTypes.date, Common.OleDbDate(DateTime.MinValue, True), False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), tables)
            End Sub
            ''' <summary>
            ''' Describes the contact groups table with nine columns. The numeric columns
            ''' Persistent, ReadOnly and Expanded have an empty default, and both date columns also
            ''' default to empty text.
            ''' </summary>
            Private Shared Sub contact_groups()
                Dim tables As New ArrayList()

                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("ExternGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("SchemeGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Persistent", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("ReadOnly", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("Expanded", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("Designation", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("CreatedDate", FieldTypes.date, "", False, False))
                tables.Add(New TableField("RoboTimeStamp", FieldTypes.date, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), tables)
            End Sub
            ''' <summary>
            ''' Describes the contacts table, the widest here at twenty-seven columns. Only five
            ''' columns are numeric (Persistent, ReadOnly, SDI, AccountSlot, IsPresenceRelevant),
            ''' and none of its columns is given a non-empty default.
            ''' </summary>
            Private Shared Sub contacts()
                Dim tables As New ArrayList()

                ' The GUID descriptor again comes first and is the only one in this list with its
                ' first flag set to True.
                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("ExternGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("SchemeGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("GroupGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Persistent", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("ReadOnly", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("Firstname", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Lastname", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Company", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Position", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Email", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("WebSite", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Street", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Zip", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("City", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Country", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("SDI", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("Phone1", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Phone2", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Phone3", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Phone4", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Entity", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("AccountSlot", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("IsPresenceRelevant", FieldTypes.numb, "", False, False))
                tables.Add(New TableField("Remark", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("CreatedDate", FieldTypes.date, "", False, False))
                tables.Add(New TableField("RoboTimeStamp", FieldTypes.date, "", False, False))

                ' Like the other subs, this sub ends with exactly one CheckDBTable call; adding a
                ' column means adding a TableField line above this call.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), tables)
            End Sub
            ''' <summary>
            ''' Describes the files table with seven columns. It is the only sub in this file that
            ''' declares a blob column.
            ''' </summary>
            Private Shared Sub files()
                Dim tables As New ArrayList()

                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("SchemeGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("FileName", FieldTypes.vchar, "", False, False))
                ' FileSize defaults to "0", whereas the numeric columns of autobackup, contact
                ' groups and contacts use an empty default.
                tables.Add(New TableField("FileSize", FieldTypes.numb, "0", False, False))
                ' FileBytes is the single FieldTypes.blob column in the file, with an empty
                ' default text like the other columns here.
                tables.Add(New TableField("FileBytes", FieldTypes.blob, "", False, False))
                ' CreatedDate uses the same computed default as in autobackup, evaluated when the
                ' sub runs.
                tables.Add(New TableField("CreatedDate", FieldTypes.date, Common.OleDbDate(DateTime.MinValue, True), False, False))
                tables.Add(New TableField("RoboTimeStamp", FieldTypes.date, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), tables)
            End Sub
            ''' <summary>
            ''' Describes the forms table with ten columns. It has no SchemeGUID column, and every
            ''' numeric column (isActive, formType, width, height, positioning, Deleted) defaults to
            ''' "0".
            ''' </summary>
            Private Shared Sub forms()
                Dim tables As New ArrayList()

                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("isActive", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("formType", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("description", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("content", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("width", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("height", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("positioning", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("Deleted", FieldTypes.numb, "0", False, False))
                ' RoboTimeStamp is the final column of every table in this file except autobackup,
                ' which ends with CreatedDate.
                tables.Add(New TableField("RoboTimeStamp", FieldTypes.date, "", False, False))

                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), tables)
            End Sub
            ''' <summary>
            ''' Describes the groups table with nine columns, including numeric priorPoll and
            ''' pollIndex, both defaulting to "0", and a params text column.
            ''' </summary>
            Private Shared Sub groups()
                Dim tables As New ArrayList()

                tables.Add(New TableField("GUID", FieldTypes.vchar, "", True, False))
                tables.Add(New TableField("SchemeGUID", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("active", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("description", FieldTypes.vchar, "0", False, False))
                tables.Add(New TableField("priorPoll", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("pollIndex", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("params", FieldTypes.vchar, "", False, False))
                tables.Add(New TableField("Deleted", FieldTypes.numb, "0", False, False))
                tables.Add(New TableField("RoboTimeStamp", FieldTypes.date, "", False, False))

                ' As in the other subs, the descriptor list and the resolved table name are handed
                ' to SQL2.CheckDBTable together.
                SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), tables)
            End Sub
#End Region
        End Class
    End Class
End Class
