' Declares the expected column layout of several database tables for the OleDB variant of the
' database check, inheriting its table-checking routine from the shared OleDB CheckDB base class.
' Each private shared routine builds an ArrayList of TableField entries in column order and passes
' it, together with a table name resolved through DB.GetTableName from an AutoprovConsts.dbTables
' member, to the inherited CheckDBTable. The routines share no state and build a fresh list on
' every call, so they can run in any order. Every table starts with a GUID field built the same
' way.
Imports System.Data.OleDb
Imports HelpersBrileVia
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.SQL2
Imports HelpersBrileVia.SQL2.OleDB

Partial Public Class Queries

	Partial Public Class CheckDB

		Partial Private Class OleDB
			Inherits HelpersBrileVia.SQL2.OleDB.CheckDB

#Region "functions"

			''' <summary>
			''' Field list for the contact groups table: identifying text columns, three yes/no
			''' flags, a memo designation and two date columns.
			''' </summary>
			Private Shared Sub contact_groups()
				Dim tableFields As New ArrayList
				' GUID is the one field in every list built with an empty third argument and True
				' as a fourth argument; the other fields pass at most three arguments.
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				' ExternGUID uses FieldTypes.ftText while the other GUID-style columns use
				' FieldTypes.isText; these are separate enum members, so changing one type does
				' not change the other.
				tableFields.Add(New TableField("ExternGUID", FieldTypes.ftText))
				tableFields.Add(New TableField("SchemeGUID", FieldTypes.isText))

				tableFields.Add(New TableField("Persistent", FieldTypes.ftYesNo))
				tableFields.Add(New TableField("ReadOnly", FieldTypes.ftYesNo))
				tableFields.Add(New TableField("Expanded", FieldTypes.ftYesNo))
				tableFields.Add(New TableField("Designation", FieldTypes.ftMemo))

				tableFields.Add(New TableField("CreatedDate", FieldTypes.ftDate))
				tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate))

				' The list is passed in the order it was filled, so inserting a field between two
				' Add calls changes its position in what CheckDBTable receives.
				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contact_groups), tableFields)
			End Sub

			''' <summary>
			''' Field list for the contacts table, which adds a GroupGUID column next to the scheme
			''' and extern identifiers, then address, phone and presence columns.
			''' </summary>
			Private Shared Sub contacts()
				Dim tableFields As New ArrayList
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				tableFields.Add(New TableField("ExternGUID", FieldTypes.ftText))
				tableFields.Add(New TableField("SchemeGUID", FieldTypes.isText))
				tableFields.Add(New TableField("GroupGUID", FieldTypes.isText))

				tableFields.Add(New TableField("Persistent", FieldTypes.ftYesNo))
				tableFields.Add(New TableField("ReadOnly", FieldTypes.ftYesNo))

				tableFields.Add(New TableField("Firstname", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Lastname", FieldTypes.ftMemo))
				' Company, Email, WebSite and Remark use ftMemoUnindexed while the neighbouring
				' memo columns use ftMemo, so the two memo kinds are chosen per column.
				tableFields.Add(New TableField("Company", FieldTypes.ftMemoUnindexed))
				tableFields.Add(New TableField("Position", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Email", FieldTypes.ftMemoUnindexed))
				tableFields.Add(New TableField("WebSite", FieldTypes.ftMemoUnindexed))
				tableFields.Add(New TableField("Street", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Zip", FieldTypes.ftLcid))
				tableFields.Add(New TableField("City", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Country", FieldTypes.ftMemo))
				tableFields.Add(New TableField("SDI", FieldTypes.ftInt))
				tableFields.Add(New TableField("Phone1", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Phone2", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Phone3", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Phone4", FieldTypes.ftMemo))
				tableFields.Add(New TableField("Entity", FieldTypes.ftMemo))

				tableFields.Add(New TableField("AccountSlot", FieldTypes.ftBigInt))
				tableFields.Add(New TableField("IsPresenceRelevant", FieldTypes.ftYesNo))
				tableFields.Add(New TableField("Remark", FieldTypes.ftMemoUnindexed))

				tableFields.Add(New TableField("CreatedDate", FieldTypes.ftDate))
				tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate))

				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_contacts), tableFields)
			End Sub

			''' <summary>
			''' Field list for the files table, which holds the file name, its size and its raw
			''' bytes in a long binary column.
			''' </summary>
			Private Shared Sub files()
				Dim tableFields As New ArrayList
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				tableFields.Add(New TableField("SchemeGUID", FieldTypes.isText))
				tableFields.Add(New TableField("FileName", FieldTypes.ftMemo))
				' The third argument is given as a string even for numeric types, here "0" for a
				' double column.
				tableFields.Add(New TableField("FileSize", FieldTypes.ftDouble, "0"))
				tableFields.Add(New TableField("FileBytes", FieldTypes.ftLongVarBinary))
				' The date argument is produced by passing Date.MinValue through OleDbDate, so
				' CheckDBTable receives a string rather than a Date value.
				tableFields.Add(New TableField("CreatedDate", FieldTypes.ftDate, HelpersBrileVia.Common.OleDbDate(Date.MinValue)))
				tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate))

				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_files), tableFields)
			End Sub

			''' <summary>
			''' Field list for the forms table; the yes/no and big integer columns all pass "0" as
			''' their third argument, while description and content pass none.
			''' </summary>
			Private Shared Sub forms()
				Dim tableFields As New ArrayList
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				tableFields.Add(New TableField("isActive", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("formType", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("description", FieldTypes.ftMemo))
				tableFields.Add(New TableField("content", FieldTypes.ftMemoUnindexed))
				tableFields.Add(New TableField("width", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("height", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("positioning", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("Deleted", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate))

				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_forms), tableFields)
			End Sub

			''' <summary>
			''' Field list for the groups table, with a poll index, a priorPoll flag and an
			''' unindexed params memo.
			''' </summary>
			Private Shared Sub groups()
				Dim tableFields As New ArrayList
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				tableFields.Add(New TableField("SchemeGUID", FieldTypes.isText))
				tableFields.Add(New TableField("active", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("description", FieldTypes.ftMemo, "0"))
				tableFields.Add(New TableField("priorPoll", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("pollIndex", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("params", FieldTypes.ftMemoUnindexed))
				tableFields.Add(New TableField("Deleted", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate))

				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_groups), tableFields)
			End Sub
			''' <summary>
			''' Field list for the logs table, which records the request values as text or memo
			''' columns together with an error index and the response parameters.
			''' </summary>
			Private Shared Sub logs()
				Dim tableFields As New ArrayList
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				tableFields.Add(New TableField("schemeGUID", FieldTypes.isText))
				tableFields.Add(New TableField("accountGUID", FieldTypes.isText))
				tableFields.Add(New TableField("reqID", FieldTypes.isText))
				tableFields.Add(New TableField("reqLIC", FieldTypes.isText))
				tableFields.Add(New TableField("reqLCID", FieldTypes.isText))
				tableFields.Add(New TableField("LicenseKey", FieldTypes.isText))
				tableFields.Add(New TableField("VersionID", FieldTypes.isText))
				tableFields.Add(New TableField("windowsUser", FieldTypes.isText))
				tableFields.Add(New TableField("LocalIP", FieldTypes.isText))
				tableFields.Add(New TableField("reqDisplayName", FieldTypes.ftMemo))
				tableFields.Add(New TableField("reqUsername", FieldTypes.ftMemo))
				tableFields.Add(New TableField("reqAuthUsername", FieldTypes.ftMemo))
				tableFields.Add(New TableField("reqPassword", FieldTypes.ftMemo))
				tableFields.Add(New TableField("reqIntUsername", FieldTypes.ftMemo))
				tableFields.Add(New TableField("reqIntPassword", FieldTypes.ftMemo))
				tableFields.Add(New TableField("errorIndex", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("responseParams", FieldTypes.ftMemoUnindexed))
				' OleDbDate is called unqualified here because HelpersBrileVia.Common is imported;
				' it resolves to the same helper that files() names in full.
				tableFields.Add(New TableField("CreatedDate", FieldTypes.ftDate, OleDbDate(Date.MinValue)))
				tableFields.Add(New TableField("Deleted", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate))

				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_logs), tableFields)
			End Sub
			''' <summary>
			''' Field list for the message editor table; unlike the other tables it has neither a
			''' Deleted flag nor a RoboTimeStamp column.
			''' </summary>
			Private Shared Sub message_editor()
				Dim tableFields As New ArrayList
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				tableFields.Add(New TableField("Message", FieldTypes.ftMemoUnindexed))
				' Width and Height pass "300" and "200" as their third argument, the only values
				' other than "0" or a date in this file.
				tableFields.Add(New TableField("Width", FieldTypes.ftInt, "300"))
				tableFields.Add(New TableField("Height", FieldTypes.ftInt, "200"))
				tableFields.Add(New TableField("Modal", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("FadeInMS", FieldTypes.ftInt, "0"))
				tableFields.Add(New TableField("FormBorder", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("Position", FieldTypes.ftInt, "0"))
				tableFields.Add(New TableField("TopMost", FieldTypes.ftYesNo, "0"))
				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_message_editor), tableFields)
			End Sub
			''' <summary>
			''' Field list for the messages table, which keys each message by type, LCID and
			''' messageId and keeps its body as unindexed XML text.
			''' </summary>
			Private Shared Sub messages()
				Dim tableFields As New ArrayList
				tableFields.Add(New TableField("GUID", FieldTypes.isText, "", True))
				tableFields.Add(New TableField("active", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("messageType", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("LCID", FieldTypes.ftLcid))
				tableFields.Add(New TableField("messageId", FieldTypes.ftBigInt, "0"))
				tableFields.Add(New TableField("messageXML", FieldTypes.ftMemoUnindexed))
				tableFields.Add(New TableField("Deleted", FieldTypes.ftYesNo, "0"))
				tableFields.Add(New TableField("RoboTimeStamp", FieldTypes.ftDate))

				' Called once the list is complete, as in every other routine here; the table name
				' comes from the ninja_messages member.
				CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_messages), tableFields)
			End Sub

#End Region

		End Class

	End Class

End Class
