' Defines the MySQL column layouts for the license code, phone ID, parameter, log, xwcg and key
' request tables, with one Private Shared Sub per table. Each sub fills its own new ArrayList with
' TableField entries in column order. It then hands that list, together with the table name
' resolved from an AutoprovConsts.dbTables member, to CheckDBTable. The subs keep their data in
' local variables only. Just ninja_keys_license_codes takes a parameter, a flag that adds four
' shop and customer GUID columns to its layout.
Imports HelpersBrileVia

Partial Public Class Queries
    Partial Public Class CheckDB
        Partial Private Class MySQL
            Inherits SQL2.MySQL.CheckDB

            ''' <summary>
            ''' Builds the main license code layout, which comes in two forms depending on
            ''' useInternRequest: with or without four GUID columns between GUID and CustomerNumber.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes(ByVal useInternRequest As Boolean)
                Dim columns As New ArrayList
                ' GUID is the first column in every layout in this file, so it names an empty
                ' predecessor. It alone takes True in the sixth argument position.
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                ' With useInternRequest False these four columns are skipped, so the chain of
                ' predecessor names has to bridge the gap; that is why CustomerNumber picks its
                ' predecessor at run time below.
                If useInternRequest Then
                    columns.Add(New TableField("CustomerGUID", FieldTypes.varchar_255, "GUID"))
                    columns.Add(New TableField("ShopCustomerGUID", FieldTypes.varchar_255, "CustomerGUID"))
                    columns.Add(New TableField("ShopInvoiceGUID", FieldTypes.varchar_255, "ShopCustomerGUID"))
                    columns.Add(New TableField("ShopArticleGUID", FieldTypes.varchar_255, "ShopInvoiceGUID"))
                End If
                ' IIf yields ShopArticleGUID when the flag is True, giving the order GUID,
                ' CustomerGUID, ShopCustomerGUID, ShopInvoiceGUID, ShopArticleGUID,
                ' CustomerNumber. With False it yields GUID, giving just GUID, CustomerNumber. IIf
                ' evaluates both branches and returns Object, which does no harm here because both
                ' branches are string literals.
                columns.Add(New TableField("CustomerNumber", FieldTypes.varchar_255, IIf(useInternRequest, "ShopArticleGUID", "GUID")))
                columns.Add(New TableField("InvoiceNumber", FieldTypes.varchar_255, "CustomerNumber"))
                columns.Add(New TableField("SchemeGUID", FieldTypes.varchar_255, "InvoiceNumber"))
                ' BrandID is varchar_255 in this table but int in the license request table, so
                ' copying values between them crosses those types.
                columns.Add(New TableField("BrandID", FieldTypes.varchar_255, "SchemeGUID"))
                columns.Add(New TableField("RequestedOn", FieldTypes.datetime, "BrandID"))
                ' LicenseKey is text here and in the phone ID and log tables, but varchar_255 in
                ' the two request tables.
                columns.Add(New TableField("LicenseKey", FieldTypes.text, "RequestedOn"))
                columns.Add(New TableField("LicenseCounter", FieldTypes.int, "LicenseKey"))
                columns.Add(New TableField("Factor", FieldTypes.decimal, "LicenseCounter"))
                columns.Add(New TableField("IsActive", FieldTypes.boolean, "Factor"))
                columns.Add(New TableField("IsTestKey", FieldTypes.boolean, "IsActive"))
                columns.Add(New TableField("LicenseDate", FieldTypes.datetime, "IsTestKey"))
                columns.Add(New TableField("ValidUntil", FieldTypes.datetime, "LicenseDate"))
                columns.Add(New TableField("Firstname", FieldTypes.varchar_max, "ValidUntil"))
                columns.Add(New TableField("Lastname", FieldTypes.varchar_max, "Firstname"))
                columns.Add(New TableField("Company", FieldTypes.varchar_max, "Lastname"))
                columns.Add(New TableField("CustomerNumber2", FieldTypes.varchar_255, "Company"))
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime, "Company"))
                columns.Add(New TableField("ChangedDate", FieldTypes.datetime, "CreatedDate"))
                ' RoboTimeStamp closes the layout as a timestamp with True as its fourth argument.
                ' All tables here use that form except the phone ID and log tables.
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "ChangedDate", True))

                ' The name comes from DB.GetTableName for the enum member, so CheckDBTable
                ' receives whatever name that call maps it to.
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes), columns)
            End Sub

            ''' <summary>
            ''' Layout for per-phone rows tied to a license key: PhoneId, an MD5 value, PhoneStatus,
            ''' SoftwareVersion, LocalIP, WinUser and the time of the last version update.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_phoneids()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("LicenseKey", FieldTypes.text, "GUID"))
                columns.Add(New TableField("PhoneId", FieldTypes.bigint, "LicenseKey"))
                columns.Add(New TableField("MD5", FieldTypes.varchar_255, "PhoneId"))
                columns.Add(New TableField("PhoneStatus", FieldTypes.int, "MD5"))
                columns.Add(New TableField("SoftwareVersion", FieldTypes.text, "PhoneStatus"))
                columns.Add(New TableField("LocalIP", FieldTypes.text, "SoftwareVersion"))
                columns.Add(New TableField("WinUser", FieldTypes.bigint, "LocalIP"))
                columns.Add(New TableField("LastVersionUpdate", FieldTypes.datetime, "WinUser"))
                ' Here CreatedDate and RoboTimeStamp pass only a name and a type, unlike the
                ' chained columns above, and RoboTimeStamp carries no True flag.
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_phoneids), columns)
            End Sub

            ''' <summary>
            ''' Layout keyed by GUID that holds a LicenseCodeGUID value and one free-text Params
            ''' column per row.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_params()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("LicenseCodeGUID", FieldTypes.varchar_255, "GUID"))
                columns.Add(New TableField("Params", FieldTypes.varchar_max, "IsActive"))
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime, "Params"))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, "CreatedDate", True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_params), columns)
            End Sub

            ''' <summary>
            ''' Log layout in which each row records a license key and PhoneId with its software
            ''' version, status, an int Reason and a free-text ReasonString.
            ''' </summary>
            Private Shared Sub ninja_keys_license_codes_logs()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("LicenseKey", FieldTypes.text, "GUID"))
                columns.Add(New TableField("PhoneId", FieldTypes.bigint, "LicenseKey"))
                columns.Add(New TableField("SoftwareVersion", FieldTypes.text, "PhoneId"))
                columns.Add(New TableField("PhoneStatus", FieldTypes.int, "SoftwareVersion"))
                columns.Add(New TableField("Reason", FieldTypes.int, "PhoneStatus"))

                columns.Add(New TableField("ReasonString", FieldTypes.varchar_max, "Reason"))

                ' As in the phone ID table, the two closing columns name no predecessor and take
                ' no True flag.
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_license_codes_logs), columns)
            End Sub

            ''' <summary>
            ''' The smallest layout in the file: besides GUID and the two closing columns it holds
            ''' only a Sequence text.
            ''' </summary>
            Private Shared Sub xwcg_params()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("Sequence", FieldTypes.varchar_max))
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_params), columns)
            End Sub

            ''' <summary>
            ''' Module rows hold a paramsGUID value together with LICID, moduleId and moduleName.
            ''' </summary>
            Private Shared Sub xwcg_modules()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("paramsGUID", FieldTypes.varchar_255))
                ' LICID's type is given as the number 4 cast to FieldTypes rather than as a named
                ' member, so it takes whichever FieldTypes member has that value.
                columns.Add(New TableField("LICID", CType(4, FieldTypes)))
                columns.Add(New TableField("moduleId", FieldTypes.int))
                columns.Add(New TableField("moduleName", FieldTypes.bigint))
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, , True))
                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_xwcg_modules), columns)
            End Sub

            ''' <summary>
            ''' Request customer layout with only an active flag and a company name besides GUID and
            ''' the dates. From this table on, no column names a predecessor.
            ''' </summary>
            Private Shared Sub ninja_keys_request_customers()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("IsActive", FieldTypes.boolean))
                columns.Add(New TableField("Company", FieldTypes.varchar_max))
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, , True))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_customers), columns)
            End Sub

            ''' <summary>
            ''' Each license request row stores customer and scheme GUIDs, Salt, an int BrandID,
            ''' invoice and customer numbers, Quantity and a LicenseKey.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("CustomerGUID", FieldTypes.varchar_255))
                columns.Add(New TableField("SchemeGUID", FieldTypes.varchar_255))
                columns.Add(New TableField("Salt", FieldTypes.varchar_255))
                columns.Add(New TableField("BrandID", FieldTypes.int))
                columns.Add(New TableField("InvoiceNumber", FieldTypes.varchar_255))
                columns.Add(New TableField("CustomerNumber", FieldTypes.varchar_255))
                columns.Add(New TableField("Quantity", FieldTypes.int))
                columns.Add(New TableField("LicenseKey", FieldTypes.varchar_255))
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, , True))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license), columns)
            End Sub

            ''' <summary>
            ''' The history layout follows the request table, but an int RequestType takes the place
            ''' of Salt and BrandID, and ShowIt is added after CreatedDate.
            ''' </summary>
            Private Shared Sub ninja_keys_request_license_history()
                Dim columns As New ArrayList
                columns.Add(New TableField("GUID", FieldTypes.varchar_255, "", , , True))
                columns.Add(New TableField("CustomerGUID", FieldTypes.varchar_255))
                columns.Add(New TableField("SchemeGUID", FieldTypes.varchar_255))
                columns.Add(New TableField("RequestType", FieldTypes.int))
                columns.Add(New TableField("InvoiceNumber", FieldTypes.varchar_255))
                columns.Add(New TableField("CustomerNumber", FieldTypes.varchar_255))
                columns.Add(New TableField("Quantity", FieldTypes.int))
                columns.Add(New TableField("LicenseKey", FieldTypes.varchar_255))
                columns.Add(New TableField("CreatedDate", FieldTypes.datetime))
                ' ShowIt is read by temp_dev/calculation.aspx: only entries with ShowIt=1 are calculated there.
                columns.Add(New TableField("ShowIt", FieldTypes.boolean))
                columns.Add(New TableField("RoboTimeStamp", FieldTypes.timestamp, , True))

                CheckDBTable(DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_history), columns)
            End Sub
        End Class
    End Class

End Class
