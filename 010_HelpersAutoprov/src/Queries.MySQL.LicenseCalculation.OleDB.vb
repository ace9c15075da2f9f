' Declares the expected column layout of database tables and hands each layout to
' HelpersBrileVia.SQL2.CheckDBTable, together with the table name that DB.GetTableName resolves.
' Each private shared sub builds a fresh ArrayList of TableField entries in column order and
' passes it on, and no state is shared between the subs. The MySQL nested class describes four
' license calculation tables using the seven-argument TableField overload. The OleDB nested class
' uses the four-argument overload and exposes CheckDB as its friend entry point, which runs its
' table subs one after another.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports HelpersBrileVia.SQL2.MySQL
Imports HelpersBrileVia.SQL2.OleDB
Imports AutoprovConsts.dbTables
Imports AutoprovConsts.tableFields
Imports System.Web
Imports System.Web.HttpUtility
Imports HelpersBrileVia.ObnorelEncryption
Imports HelpersBrileVia
Imports System.Security.Cryptography
Imports System.configuration
Imports HelpersBrileViaTest
Imports HelpersBrileVia.SafeConverts
Imports HelpersBrileVia.SQL2
Imports HelpersBrileVia.SQL2.MySQL.CheckDB
Imports HelpersBrileVia.SQL2.OleDB.CheckDB
Imports System.Data.Common
Imports HelpersBrileVia.SQL2.MySQL.CheckDB.FieldTypes
Imports HelpersBrileVia.SQL2.OleDB.CheckDB.FieldTypes
Imports System.xml
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography.X509Certificates
Imports HelpersBrileVia.SOAP
Imports HelpersBrileVia.Validations
Imports ChilkatDotNet2


Partial Public Class Queries


    Partial Public Class CheckDB

#Region "MySQL"
        Partial Private Class MySQL
            Inherits HelpersBrileVia.SQL2.MySQL.CheckDB

            ''License Calculation Service
            Private Shared Sub ninja_keys_request_license_calculation()
                ' Builds the main license calculation table: one row per GUID carrying customer,
                ' scheme, invoice and key identifiers, plus UnitPrice, Quantity, CalculationDays
                ' and CalculationMonth. Of the seven arguments, only GUID sets the sixth to True
                ' and only RoboTimeStamp sets the fourth, and every MySQL table here follows that
                ' same pattern.
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", False, "", True, False))
                c.Add(New TableField("CustomerGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("SchemeGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("InvoiceNumber", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("CustomerNumber", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("LicenseKey", FieldTypes.VarChar, "", False, "", False, False))
                ' UnitPrice is the only Currency column in these tables, and it is stored apart
                ' from Quantity; no total column is declared, so any amount is left to code that
                ' reads the rows.
                c.Add(New TableField("UnitPrice", FieldTypes.Currency, "", False, "", False, False))
                c.Add(New TableField("Quantity", FieldTypes.Number, "", False, "", False, False))
                c.Add(New TableField("CalculationDays", FieldTypes.Number, "", False, "", False, False))
                c.Add(New TableField("CalculationMonth", FieldTypes.datetime, "", False, "", False, False))
                ' IsCancellation and UpdateQuantity are read and written by temp_dev/calculation.aspx.
                c.Add(New TableField("IsCancellation", FieldTypes.Number, "", False, "", False, False))
                c.Add(New TableField("UpdateQuantity", FieldTypes.Number, "", False, "", False, False))
                ' RoboTimeStamp uses the TimeStamp type here, while the OleDB tables below declare
                ' it as DateTime with its flag left False.
                c.Add(New TableField("RoboTimeStamp", FieldTypes.TimeStamp, "", True, "", False, False))
                ' The column list is checked against whatever physical name DB.GetTableName
                ' returns for the dbTables member, not against the literal member name.
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation), c)
            End Sub

            ''' <summary>
            ''' Repeats the identifier columns of the main calculation table but keeps only Quantity
            ''' and CalculationMonth as data. It has no price, day count or the IsCancellation and
            ''' UpdateQuantity columns.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_updates()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", False, "", True, False))
                c.Add(New TableField("CustomerGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("SchemeGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("InvoiceNumber", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("CustomerNumber", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("LicenseKey", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("Quantity", FieldTypes.Number, "", False, "", False, False))
                c.Add(New TableField("CalculationMonth", FieldTypes.datetime, "", False, "", False, False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_updates), c)
            End Sub

            ''' <summary>
            ''' The cancellations table keeps only identifiers and CalculationMonth, with no
            ''' Quantity column, so a row names a key for a month rather than an amount.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_cancellations()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", False, "", True, False))
                c.Add(New TableField("CustomerGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("SchemeGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("InvoiceNumber", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("CustomerNumber", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("LicenseKey", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("CalculationMonth", FieldTypes.datetime, "", False, "", False, False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_cancellations), c)
            End Sub

            ''' <summary>
            ''' Hardcopy rows are tied to a customer, scheme and month, without invoice number or
            ''' license key, and store one document per GUID.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_calculation_hardcopy()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", False, "", True, False))
                c.Add(New TableField("CustomerGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("SchemeGUID", FieldTypes.VarChar, "", False, "", False, False))
                c.Add(New TableField("CalculationMonth", FieldTypes.datetime, "", False, "", False, False))
                ' PDF holds the bytes PDF.PrintPDF returns.
                c.Add(New TableField("PDF", FieldTypes.Binary_Large, "", False, "", False, False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.TimeStamp, "", True, "", False, False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_hardcopy), c)
            End Sub

        End Class
#End Region

#Region "OleDB"
        Partial Private Class OleDB
            Inherits HelpersBrileVia.SQL2.OleDB.CheckDB


            ''' <summary>
            ''' Runs the OleDB table checks in a fixed sequence. Each sub builds its own column list
            ''' and calls CheckDBTable, and none reads a result from an earlier one, so the order
            ''' only decides which table is checked first. A new table needs both its sub and a call
            ''' added here, or it is never checked.
            ''' </summary>
            Friend Shared Sub CheckDB()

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
                schemes()

            End Sub

            ''' <summary>
            ''' The OleDB overload takes a name, a type, a third string argument and one flag. GUID
            ''' is the column with the flag set to True in every OleDB table here except
            ''' app_settings.
            ''' </summary>
            Private Shared Sub configuration()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", True))
                ' YesNo columns pass "0" as the third argument, the same slot that stays empty for
                ' text and memo columns.
                c.Add(New TableField("Active", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("AprTemplatePath", FieldTypes.Memo, "", False))
                c.Add(New TableField("DownloadContentType", FieldTypes.Memo, "", False))
                c.Add(New TableField("DownloadFileName", FieldTypes.Memo, "", False))
                ' UseCryptedParams is declared as Memo, so it holds text rather than a YesNo value
                ' like Active and Deleted.
                c.Add(New TableField("UseCryptedParams", FieldTypes.Memo, "", False))
                c.Add(New TableField("Deleted", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.DateTime, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_configuration), c)
            End Sub

            Private Shared Sub app_settings()
                Dim c As New ArrayList
                ' app_settings has no GUID column; SettingType, a Long with "0" as its third
                ' argument, is the column carrying the True flag instead.
                c.Add(New TableField("SettingType", FieldTypes.Long, "0", True))
                c.Add(New TableField("SettingName", FieldTypes.VarChar, "", False))
                c.Add(New TableField("SettingValue", FieldTypes.Memo, "", False))
                ' SettingValue is Memo while SettingData uses LongText, so the two value columns
                ' are declared with different types.
                c.Add(New TableField("SettingData", FieldTypes.LongText, "", False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.DateTime, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_app_settings), c)
            End Sub

            Private Shared Sub agents()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", True))
                c.Add(New TableField("Active", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("IsSuperAdmin", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("Rights", FieldTypes.Memo, "", False))
                c.Add(New TableField("Schemes", FieldTypes.Memo, "", False))
                c.Add(New TableField("LoginName", FieldTypes.VarChar, "", False))
                c.Add(New TableField("LoginPsw", FieldTypes.VarChar, "", False))
                ' Salutation is declared YesNo, so it can hold only two states, unlike the
                ' free-text name columns after it.
                c.Add(New TableField("Salutation", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("Firstname", FieldTypes.Text, "", False))
                c.Add(New TableField("Lastname", FieldTypes.Text, "", False))
                c.Add(New TableField("Email", FieldTypes.Memo, "", False))
                ' CreatedDate's third argument is built by HelpersBrileVia.Common.OleDbDate from
                ' Date.MinValue, rather than left empty as for RoboTimeStamp.
                c.Add(New TableField("CreatedDate", FieldTypes.DateTime, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                c.Add(New TableField("Deleted", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.DateTime, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_agents), c)
            End Sub

            Private Shared Sub accounts()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", True))
                c.Add(New TableField("SchemeGUID", FieldTypes.VarChar, "", False))
                c.Add(New TableField("GroupGUID", FieldTypes.VarChar, "", False))
                ' Column names in accounts start in lower case (active, description, pollIndex)
                ' while other tables use upper case; the names are passed exactly as written.
                c.Add(New TableField("active", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("description", FieldTypes.Text, "", False))
                ' pollIndex is a Long with "0" as its third argument, the same as SettingType and
                ' CredentialsIndex.
                c.Add(New TableField("pollIndex", FieldTypes.Long, "0", False))
                c.Add(New TableField("intUsername", FieldTypes.Text, "", False))
                c.Add(New TableField("intPassword", FieldTypes.Text, "", False))
                c.Add(New TableField("pcInfo", FieldTypes.Memo, "", False))
                c.Add(New TableField("CostUnit", FieldTypes.Memo, "", False))
                c.Add(New TableField("Deleted", FieldTypes.YesNo, "0", False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.DateTime, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_accounts), c)
            End Sub

            ''' <summary>
            ''' Credential rows refer to an account only through the AccountGUID text column; the
            ''' list declares no relation between the two tables.
            ''' </summary>
            Private Shared Sub account_credentials()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", True))
                c.Add(New TableField("AccountGUID", FieldTypes.VarChar, "", False))
                c.Add(New TableField("CredentialsIndex", FieldTypes.Long, "0", False))
                c.Add(New TableField("DisplayName", FieldTypes.Text, "", False))
                c.Add(New TableField("Username", FieldTypes.Text, "", False))
                c.Add(New TableField("AuthUsername", FieldTypes.Text, "", False))
                c.Add(New TableField("Password", FieldTypes.Text, "", False))
                c.Add(New TableField("RoboTimeStamp", FieldTypes.DateTime, "", False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_account_credentials), c)
            End Sub

            ''' <summary>
            ''' autobackup leaves the third argument empty for its Long count columns, unlike the
            ''' "0" used for Long columns elsewhere. It also has no RoboTimeStamp column.
            ''' CreatedDate gets the same Date.MinValue-based third argument as in agents.
            ''' </summary>
            Private Shared Sub autobackup()
                Dim c As New ArrayList
                c.Add(New TableField("GUID", FieldTypes.VarChar, "", True))
                c.Add(New TableField("DataLength", FieldTypes.Long, "", False))
                c.Add(New TableField("CntTables", FieldTypes.Long, "", False))
                c.Add(New TableField("CntRows", FieldTypes.Long, "", False))
                c.Add(New TableField("CntErrors", FieldTypes.Long, "", False))
                c.Add(New TableField("CreatedDate", FieldTypes.DateTime, HelpersBrileVia.Common.OleDbDate(Date.MinValue, True), False))
                HelpersBrileVia.SQL2.CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_autobackup), c)
            End Sub

        End Class
#End Region


    End Class
End Class
