' Builds, stores and checks license keys and the phone IDs registered against them, in database
' tables whose names are given to a constructor and kept in shared fields. GenerateLicenseKey
' packs module flags into a bit sum and asks JugglerLicenser for a code not yet in the license
' table. The SaveKeyJuggler overloads store such a key with its counter, factor and validity.
' Autoprovisioning loads a key, its phone rows and its parameters into a JugglerKey, and its
' register and unregister methods decide a status from that snapshot before writing phone rows. A
' KeysLicense must be constructed before any query runs, because every query reads the shared
' table names, and a ValidUntil in year 1899 marks a key with no end date.
Imports HelpersBrileVia
Imports HelpersBrileVia.Crypt
Imports HelpersBrileVia.SQL2
Imports System.Text

Public Class KeysLicense
    ''' <summary>
    ''' These fields are Shared, so each new KeysLicense overwrites the settings for every caller in
    ''' the process. The five-argument constructor leaves the customer and invoice table names as an
    ''' earlier instance set them.
    ''' </summary>
    Friend Shared _testVersionDays As Integer
    Friend Shared _publicKey As String
    Friend Shared _dbTableLicenseCodes As String
    Friend Shared _dbTableLicenseCodesPhoneIds As String
    Friend Shared _dbTableLicenseCodesParams As String
    Friend Shared _dbTableCustomers As String
    Friend Shared _dbTableInvoices As String
    Friend Shared _dbTableInvoiceDetails As String
    Friend Shared _dbTableInvoiceUpdates As String

    Sub New(TestVersionDays As Integer, PublicKey As String, dbTable_LicenseCodes As String, dbTable_LicenseCodesPhoneIds As String, dbTable_LicenseCodesParams As String)
        _testVersionDays = TestVersionDays
        _publicKey = PublicKey
        _dbTableLicenseCodes = dbTable_LicenseCodes
        _dbTableLicenseCodesPhoneIds = dbTable_LicenseCodesPhoneIds
        _dbTableLicenseCodesParams = dbTable_LicenseCodesParams
    End Sub

    Sub New(TestVersionDays As Integer,
            PublicKey As String,
            dbTable_LicenseCodes As String,
            dbTable_LicenseCodesPhoneIds As String,
            dbTable_LicenseCodesParams As String,
            dbTable_Customers As String,
            dbTable_Invoices As String,
            dbTable_InvoiceDetails As String,
            dbTable_InvoiceUpdates As String)
        _testVersionDays = TestVersionDays
        _publicKey = PublicKey
        _dbTableLicenseCodes = dbTable_LicenseCodes
        _dbTableLicenseCodesPhoneIds = dbTable_LicenseCodesPhoneIds
        _dbTableLicenseCodesParams = dbTable_LicenseCodesParams
        _dbTableCustomers = dbTable_Customers
        _dbTableInvoices = dbTable_Invoices
        _dbTableInvoiceDetails = dbTable_InvoiceDetails
        _dbTableInvoiceUpdates = dbTable_InvoiceUpdates
    End Sub

    ''' <summary>
    ''' Prepares a value for use inside a single-quoted SQL literal by doubling backslashes and
    ''' single quotes, so a\b'c becomes a\\b''c. Nothing is passed through unchanged.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' True when at least one row of the license table already holds this exact key.
    ''' GenerateLicenseKey uses it to reject a generated code that is already taken.
    ''' </summary>
    Private Shared Function JugglerKeyExists(licenseKey As String) As Boolean
        Return (SELECT_COUNT_FROM_TABLE(_dbTableLicenseCodes, String.Format("LicenseKey='{0}'", SqlText(licenseKey))) > 0)
    End Function

    Public Function GenerateLicenseKey(basic As Boolean,
                                       juggler As Boolean,
                                       pro As Boolean,
                                       cti As Boolean,
                                       tapi As Boolean,
                                       outlook As Boolean,
                                       p2pEnc As Boolean,
                                       desktopSharing As Boolean,
                                       codec1080 As Boolean,
                                       video1001 As Boolean,
                                       video1002 As Boolean,
                                       isTrialKey As Boolean) As String
        ' The array has one slot per bit, indexes 0 to 31. Every LicModules value must lie in that
        ' range, because each value is used directly as an index below.
        Dim arrModuleLicenses(31) As Integer
        ' Each enum value gets 1 when its matching flag is set and 0 otherwise. An enum value with
        ' no branch here stays 0.
        For Each licMod As JugglerLicenser.LicModules In System.Enum.GetValues(GetType(JugglerLicenser.LicModules))
            Dim thisModValue As Integer = 0
            If licMod = JugglerLicenser.LicModules.Basic Then
                thisModValue = IIf(basic = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.Juggler Then
                thisModValue = IIf(juggler = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.Pro Then
                thisModValue = IIf(pro = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.CTI Then
                thisModValue = IIf(cti = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.TAPI Then
                thisModValue = IIf(tapi = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.OutlookPlugin Then
                thisModValue = IIf(outlook = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.P2PEncryption Then
                thisModValue = IIf(p2pEnc = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.DesktopSharing Then
                thisModValue = IIf(desktopSharing = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.Codec1080 Then
                thisModValue = IIf(codec1080 = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.VideoCodec1001 Then
                thisModValue = IIf(video1001 = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.VideoCodec1002 Then
                thisModValue = IIf(video1002 = True, 1, 0)
            ElseIf licMod = JugglerLicenser.LicModules.IsTrialLicense Then
                thisModValue = IIf(isTrialKey = True, 1, 0)
            End If
            arrModuleLicenses(licMod) = thisModValue
        Next
        ' Builds a bit mask in which a module with index i adds 2^i when it is enabled. For
        ' example, modules with indexes 0 and 3 enabled give 1 + 8 = 9. An unsigned sum lets bit
        ' 31 fit.
        Dim licenseSum As UInteger = 0
        For ip As Integer = 0 To arrModuleLicenses.Length - 1
            licenseSum += arrModuleLicenses(ip) * (2 ^ ip)
        Next
        Dim licenseKey = ""
        ' Keeps regenerating until a call returns a non-empty code that JugglerKeyExists does not
        ' find. The loop ends only when such a code comes back.
        Do While licenseKey = "" OrElse JugglerKeyExists(licenseKey)
            licenseKey = JugglerLicenser.GenerateLicenseCode(licenseSum, _publicKey)
        Loop
        Return licenseKey
    End Function

    ''' <summary>
    ''' Writes one phone row for a key under the caller's GUID, together with the MD5 hash of the
    ''' phone ID.
    ''' </summary>
    Public Function SaveKeyJugglerPhoneIds(theGUID As String, licenseKey As String, PhoneId As String, PhoneStatus As Integer, CreatedDate As DateTime) As Boolean
        Dim fieldList As New List(Of FieldValue)
        fieldList.Add(New FieldValue("LicenseKey", licenseKey))
        fieldList.Add(New FieldValue("PhoneId", PhoneId))
        fieldList.Add(New FieldValue("MD5", MD5.MD5Hash(PhoneId)))
        fieldList.Add(New FieldValue("PhoneStatus", PhoneStatus))
        fieldList.Add(New FieldValue("CreatedDate", CreatedDate))
        Return SQL2.SaveRow(_dbTableLicenseCodesPhoneIds, fieldList, "GUID", theGUID, False)
    End Function

    Public Function UnregisterTestPhones(licenseKey As String) As Boolean
        ' The enum members in this String array are converted to their numeric values, 1 and 0.
        ' The update therefore moves every Registered phone of the key to Unregistered and leaves
        ' Banned rows alone.
        Dim sql As String() = {_dbTableLicenseCodesPhoneIds, PhoneStatus.Unregistered, SqlText(licenseKey), PhoneStatus.Registered}
        Return ExecuteCommand(String.Format("UPDATE {0} SET PhoneStatus={1} WHERE LicenseKey='{2}' AND PhoneStatus={3}", sql))
    End Function

    ''' <summary>
    ''' Holds the name fields of a reseller customer, copied as given.
    ''' </summary>
    Public Class ResellerCustomer
        Public CustomerNumber As String
        Public Firstname As String
        Public Lastname As String
        Public Company As String
        Public Sub New(_customerNumber As String, _firstname As String, _lastname As String, _company As String)
            CustomerNumber = _customerNumber
            Firstname = _firstname
            Lastname = _lastname
            Company = _company
        End Sub
    End Class

    ''' <summary>
    ''' Stored as its integer value in the PhoneStatus column. JugglerKeyPhoneID casts that integer
    ''' back to this enum.
    ''' </summary>
    Public Enum PhoneStatus
        NotSet = -1
        Registered = 0
        Unregistered = 1
        Banned = 2
    End Enum

    ''' <summary>
    ''' NotSet is what the Autoprovisioning methods return when none of their branches sets a
    ''' result, for example when a save fails.
    ''' </summary>
    Public Enum ResponseStatus
        NotSet = 0
        License_is_not_active
        License_counter_0_cause_of_update  'Wait until licensing is complete to register more PhoneIds.
        License_is_expired
        Customer_does_not_match
        Max_number_of_licenses_reached
        Phone_new_registeration_succeeded
        Phone_already_registered
        Phone_already_deregistered
        Phone_banned
        Phone_reregisteration_succeeded
        Phone_deregisteration_succeeded
        Phone_license_combination_not_found
    End Enum

    ''' <summary>
    ''' Methods here read the outer class's shared table names and test-day count. A KeysLicense
    ''' constructor must have run first.
    ''' </summary>
    Public Class Autoprovisioning
        Public Class JugglerKey
            Public GUID As String
            Public CustomerGUID As String
            Public ShopCustomerGUID As String
            Public ShopInvoiceGUID As String
            Public ShopArticleGUID As String
            Public SchemeGUID As String
            Public BrandID As Integer
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public Firstname As String
            Public Lastname As String
            Public Company As String
            Public ArticleGUID As String
            Public LicenseKey As String
            ''' <summary>
            ''' LicenseCounterOrig is the counter as stored. LicenseCounter is the effective phone
            ''' limit that CheckRegisterPhone compares against.
            ''' </summary>
            Public LicenseCounterOrig As Integer
            Public LicenseCounter As Integer
            Public Factor As Integer
            Public IsActive As Boolean
            Public IsTestKey As Boolean
            Public LicenseDate As DateTime
            Public ValidUntil As DateTime
            Public CreatedDate As DateTime
            Public PhoneIDs As New List(Of JugglerKeyPhoneID)
            Public Params As New List(Of Helpers.AprParam)

            Sub New()
            End Sub

            ''' <summary>
            ''' A column missing from the row yields Nothing, which is passed to Common.NotNullValue
            ''' like a real value. Boolean columns go through CBool first, so a stored 1 or 0
            ''' becomes True or False.
            ''' </summary>
            Private Function GetDataFieldValue(DR As DataRow, fieldName As String, objType As Type) As Object
                Dim data As Object = Nothing
                If DR.Table.Columns.Contains(fieldName) Then
                    data = DR(fieldName)
                    If objType Is GetType(Boolean) Then data = CBool(data)
                End If
                Return Common.NotNullValue(data, objType)
            End Function

            ''' <summary>
            ''' Maps a license row, its phone rows and its parameter string into this snapshot. It
            ''' does not read the database itself.
            ''' </summary>
            Sub New(_drLicenseCode As DataRow, _dtPhoneIds As DataTable, _params As String)
                GUID = GetDataFieldValue(_drLicenseCode, "GUID", GetType(String))
                CustomerGUID = GetDataFieldValue(_drLicenseCode, "CustomerGUID", GetType(String))
                ShopCustomerGUID = GetDataFieldValue(_drLicenseCode, "ShopCustomerGUID", GetType(String))
                ShopInvoiceGUID = GetDataFieldValue(_drLicenseCode, "ShopInvoiceGUID", GetType(String))
                ShopArticleGUID = GetDataFieldValue(_drLicenseCode, "ShopArticleGUID", GetType(String))
                SchemeGUID = GetDataFieldValue(_drLicenseCode, "SchemeGUID", GetType(String))
                BrandID = GetDataFieldValue(_drLicenseCode, "BrandID", GetType(Integer))
                InvoiceNumber = GetDataFieldValue(_drLicenseCode, "InvoiceNumber", GetType(String))
                CustomerNumber = GetDataFieldValue(_drLicenseCode, "CustomerNumber", GetType(String))
                Firstname = GetDataFieldValue(_drLicenseCode, "Firstname", GetType(String))
                Lastname = GetDataFieldValue(_drLicenseCode, "Lastname", GetType(String))
                Company = GetDataFieldValue(_drLicenseCode, "Company", GetType(String))
                ArticleGUID = GetDataFieldValue(_drLicenseCode, "ArticleGUID", GetType(String))
                LicenseKey = GetDataFieldValue(_drLicenseCode, "LicenseKey", GetType(String))
                LicenseCounterOrig = GetDataFieldValue(_drLicenseCode, "LicenseCounter", GetType(Integer))
                Factor = GetDataFieldValue(_drLicenseCode, "Factor", GetType(Integer))
                IsActive = GetDataFieldValue(_drLicenseCode, "IsActive", GetType(Boolean))
                LicenseDate = GetDataFieldValue(_drLicenseCode, "LicenseDate", GetType(DateTime))
                ValidUntil = GetDataFieldValue(_drLicenseCode, "ValidUntil", GetType(DateTime))
                CreatedDate = GetDataFieldValue(_drLicenseCode, "CreatedDate", GetType(DateTime))
                ' A key counts as a test key when its flag is set or when it has a real end date,
                ' that is a year after 1899.
                IsTestKey = GetDataFieldValue(_drLicenseCode, "IsTestKey", GetType(Boolean)) Or ValidUntil.Year > 1899
                ' Only keys without an end date (year 1899) get the counter multiplied by Factor
                ' and rounded up. For example, a stored counter of 2 with Factor 2 allows 4
                ' phones, while a dated key keeps its stored counter.
                LicenseCounter = IIf(ValidUntil.Year = 1899, CInt(Math.Ceiling(LicenseCounterOrig * Factor)), LicenseCounterOrig)
                ' Phone rows are read by column name without GetDataFieldValue. The phone table
                ' must have all five columns.
                For Each dr As DataRow In _dtPhoneIds.Rows
                    PhoneIDs.Add(New JugglerKeyPhoneID(dr("GUID"), dr("LicenseKey"), dr("PhoneId"), dr("PhoneStatus"), dr("CreatedDate")))
                Next
                Params = Helpers.StringToAprParams(_params, False)
            End Sub

            Public Class JugglerKeyPhoneID
                Public GUID As String
                Public LicenseKey As String
                Public PhoneID As String
                Public PhoneStatus As PhoneStatus
                Public CreatedDate As DateTime

                ''' <summary>
                ''' The status arrives as an integer from the database and is cast to PhoneStatus.
                ''' </summary>
                Sub New(_guid As String, _licenseKey As String, _phoneID As String, _phoneStatus As Integer, _createdDate As DateTime)
                    GUID = _guid
                    LicenseKey = _licenseKey
                    PhoneID = _phoneID
                    PhoneStatus = CType(_phoneStatus, PhoneStatus)
                    CreatedDate = _createdDate
                End Sub

            End Class
        End Class

        ''' <summary>
        ''' When no license row matches, the empty JugglerKey is returned. It has IsActive False and
        ''' no phones, so callers report the key as not active.
        ''' </summary>
        Public Function GetJugglerKey(licenseKey As String) As JugglerKey
            Dim _jugglerKey As New JugglerKey

            Dim drLicenseCode As DataRow = SELECT_ROW_FROM_TABLE(_dbTableLicenseCodes, String.Format("LicenseKey='{0}'", SqlText(licenseKey)), True)
            If drLicenseCode IsNot Nothing Then
                ' Phone rows are fetched with the key as stored in the row, and parameters are
                ' looked up by the row's GUID.
                Dim dtPhoneIds As DataTable = SELECT_FROM_TABLE(_dbTableLicenseCodesPhoneIds, String.Format("LicenseKey='{0}'", SqlText(Convert.ToString(drLicenseCode("LicenseKey")))), 0)
                Dim _params As String = SELECT_SCALAR_FROM_TABLE(_dbTableLicenseCodesParams, "Params", String.Format("LicenseCodeGUID='{0}'", SqlText(Convert.ToString(drLicenseCode("GUID")))), GetType(String))
                _jugglerKey = New JugglerKey(drLicenseCode, dtPhoneIds, _params)
            End If

            Return _jugglerKey
        End Function

        ''' <summary>
        ''' Writes a phone row as Registered and stamps LastVersionUpdate. It performs no activity,
        ''' expiry or limit checks; those live in CheckRegisterPhone, which itself writes nothing.
        ''' </summary>
        Public Function RegPhone(licenseKey As String, phoneId As String) As Boolean
            Dim _saveSuccess As Boolean
            Dim _jugglerKey As JugglerKey = GetJugglerKey(licenseKey)
            Dim _jugglerKeyPhoneID As JugglerKey.JugglerKeyPhoneID = Nothing

            ' No Exit For is used, so if the same phone ID appears twice, the last row in the list
            ' is the one updated.
            For Each mpID As JugglerKey.JugglerKeyPhoneID In _jugglerKey.PhoneIDs
                If mpID.PhoneID = phoneId Then _jugglerKeyPhoneID = mpID
            Next

            Dim fieldList As New List(Of FieldValue)
            fieldList.Add(New FieldValue("PhoneStatus", CInt(PhoneStatus.Registered)))
            fieldList.Add(New FieldValue("LastVersionUpdate", Now))
            ' With no usable existing row, a new row is built with a fresh GUID, the key, the
            ' phone ID, its MD5 hash and a creation time. Otherwise only status and timestamp are
            ' saved onto the existing row.
            If _jugglerKeyPhoneID Is Nothing OrElse _jugglerKeyPhoneID.GUID = "" Then
                Dim newGuid As String = Common.NewGUID(32)
                fieldList.Add(New FieldValue("GUID", newGuid))
                fieldList.Add(New FieldValue("LicenseKey", licenseKey))
                fieldList.Add(New FieldValue("PhoneId", phoneId))
                fieldList.Add(New FieldValue("MD5", MD5.MD5Hash(phoneId)))
                fieldList.Add(New FieldValue("CreatedDate", Now))
                _saveSuccess = SQL2.SaveRow(_dbTableLicenseCodesPhoneIds, fieldList, "GUID", newGuid, False)
            Else
                _saveSuccess = SQL2.SaveRow(_dbTableLicenseCodesPhoneIds, fieldList, "GUID", _jugglerKeyPhoneID.GUID, False)
            End If

            Return _saveSuccess
        End Function

        ''' <summary>
        ''' Evaluates a registration request without saving anything. The checks run in a fixed
        ''' order: active, expiry, customer number, then phone state against the limit.
        ''' </summary>
        Public Function CheckRegisterPhone(customerNumber As String, licenseKey As String, phoneId As String) As ResponseStatus
            Dim _responseStatus As ResponseStatus = ResponseStatus.NotSet

            Dim _jugglerKey As JugglerKey = GetJugglerKey(licenseKey)

            If Not _jugglerKey.IsActive Then
                _responseStatus = ResponseStatus.License_is_not_active
            ElseIf _jugglerKey.ValidUntil.Year > 1899 AndAlso _jugglerKey.ValidUntil < Now Then
                _responseStatus = ResponseStatus.License_is_expired
            ElseIf _jugglerKey.CustomerNumber <> customerNumber Then
                _responseStatus = ResponseStatus.Customer_does_not_match
            Else
                Dim _phoneStatusRegistered As Integer = 0
                Dim _jugglerKeyPhoneID As JugglerKey.JugglerKeyPhoneID = Nothing

                ' Counts only Registered phones toward the limit. Unregistered and Banned rows do
                ' not use up a slot.
                For Each mpID As JugglerKey.JugglerKeyPhoneID In _jugglerKey.PhoneIDs
                    If mpID.PhoneStatus = PhoneStatus.Registered Then _phoneStatusRegistered += 1
                    If mpID.PhoneID = phoneId Then _jugglerKeyPhoneID = mpID
                Next

                ' For example, with LicenseCounter 3 and three Registered phones, a new phone gets
                ' Max_number_of_licenses_reached, while with two it gets
                ' Phone_new_registeration_succeeded.
                If _jugglerKeyPhoneID Is Nothing Then
                    If _phoneStatusRegistered < _jugglerKey.LicenseCounter Then
                        _responseStatus = ResponseStatus.Phone_new_registeration_succeeded
                    Else
                        _responseStatus = ResponseStatus.Max_number_of_licenses_reached
                    End If
                ElseIf _jugglerKeyPhoneID.PhoneStatus = PhoneStatus.Registered Then
                    _responseStatus = ResponseStatus.Phone_already_registered
                ElseIf _jugglerKeyPhoneID.PhoneStatus = PhoneStatus.Banned Then
                    _responseStatus = ResponseStatus.Phone_banned
                ElseIf _jugglerKeyPhoneID.PhoneStatus = PhoneStatus.Unregistered Then
                    If _phoneStatusRegistered < _jugglerKey.LicenseCounter Then
                        _responseStatus = ResponseStatus.Phone_reregisteration_succeeded
                    Else
                        _responseStatus = ResponseStatus.Max_number_of_licenses_reached
                    End If
                End If
            End If

            Return _responseStatus
        End Function

        ''' <summary>
        ''' Passes its arguments unchanged to the eight-argument SaveKeyJuggler.
        ''' </summary>
        Public Function SetJugglerKey(customerNumber As String, articleGUID As String, licenseKey As String, licenseCounter As Integer, isActive As Boolean, licenseDate As DateTime, validUntil As DateTime, isTestKey As Boolean) As Boolean
            Return SaveKeyJuggler(customerNumber, articleGUID, licenseKey, licenseCounter, isActive, licenseDate, validUntil, isTestKey)
        End Function

        ''' <summary>
        ''' Saves a license row under a freshly generated GUID each call, so repeated calls create
        ''' separate rows rather than updating one.
        ''' </summary>
        Public Function SaveKeyJuggler(customerNumber As String, articleGUID As String, licenseKey As String, licenseCounter As Integer, isActive As Boolean, licenseDate As DateTime, validUntil As DateTime, isTestKey As Boolean) As Boolean
            Dim fieldList As New List(Of FieldValue)
            Dim theGUID As String = Common.NewGUID(32)
            ' A default DateTime is stored as 31 December 1899. Readers treat that as having no
            ' end date, which means no expiry and a counter multiplied by Factor.
            If validUntil = Nothing Then validUntil = New DateTime(1899, 12, 31)
            ' This overload always stores a Factor of 1, so the effective counter equals the
            ' stored counter.
            Dim _factor As Double = 1
            fieldList.Add(New FieldValue("CustomerNumber", customerNumber))
            fieldList.Add(New FieldValue("ArticleGUID", articleGUID))
            fieldList.Add(New FieldValue("LicenseKey", licenseKey))
            fieldList.Add(New FieldValue("LicenseCounter", licenseCounter))
            fieldList.Add(New FieldValue("Factor", _factor))
            fieldList.Add(New FieldValue("IsActive", IIf(isActive = True, 1, 0)))
            fieldList.Add(New FieldValue("IsTestKey", IIf(isTestKey = True, 1, 0)))
            fieldList.Add(New FieldValue("LicenseDate", licenseDate))
            fieldList.Add(New FieldValue("ValidUntil", validUntil))
            Return SQL2.SaveRow(_dbTableLicenseCodes, fieldList, "GUID", theGUID, False)
        End Function
        ''' <summary>
        ''' Like the shorter overload, but it stores the caller's factor, shop and invoice
        ''' references, name fields, and a RequestedOn timestamp of the current time.
        ''' </summary>
        Public Function SaveKeyJuggler(customerGUID As String,
                                       shopCustomerGUID As String,
                                       shopInvoiceGUID As String,
                                       shopArticleGUID As String,
                                       customerNumber As String,
                                       invoiceNumber As String,
                                       schemeGUID As String,
                                       brandID As Integer,
                                       licenseKey As String,
                                       licenseCounter As Integer,
                                       factor As Double,
                                       isActive As Boolean,
                                       licenseDate As DateTime,
                                       validUntil As DateTime,
                                       isTrialKey As Boolean,
                                       shopFirstname As String,
                                       shopLastname As String,
                                       shopCompany As String,
                                       shopCustomerNumber2 As String) As Boolean
            Dim fieldList As New List(Of FieldValue)
            Dim theGUID As String = Common.NewGUID(32)
            If validUntil = Nothing Then validUntil = New DateTime(1899, 12, 31)
            fieldList.Add(New FieldValue("CustomerGUID", customerGUID))
            fieldList.Add(New FieldValue("ShopCustomerGUID", shopCustomerGUID))
            fieldList.Add(New FieldValue("ShopInvoiceGUID", shopInvoiceGUID))
            fieldList.Add(New FieldValue("ShopArticleGUID", shopArticleGUID))
            fieldList.Add(New FieldValue("CustomerNumber", customerNumber))
            fieldList.Add(New FieldValue("InvoiceNumber", invoiceNumber))
            fieldList.Add(New FieldValue("SchemeGUID", schemeGUID))
            fieldList.Add(New FieldValue("BrandID", brandID))
            fieldList.Add(New FieldValue("RequestedOn", DateTime.Now))
            fieldList.Add(New FieldValue("LicenseKey", licenseKey))
            fieldList.Add(New FieldValue("LicenseCounter", licenseCounter))
            fieldList.Add(New FieldValue("Factor", factor))
            fieldList.Add(New FieldValue("IsActive", IIf(isActive, 1, 0)))
            fieldList.Add(New FieldValue("IsTestKey", IIf(isTrialKey, 1, 0)))
            fieldList.Add(New FieldValue("LicenseDate", licenseDate))
            fieldList.Add(New FieldValue("ValidUntil", validUntil))
            fieldList.Add(New FieldValue("Firstname", shopFirstname))
            fieldList.Add(New FieldValue("Lastname", shopLastname))
            fieldList.Add(New FieldValue("Company", shopCompany))
            fieldList.Add(New FieldValue("CustomerNumber2", shopCustomerNumber2))
            Return SQL2.SaveRow(_dbTableLicenseCodes, fieldList, "GUID", theGUID, False)
        End Function

        ''' <summary>
        ''' Only active keys are handled. For them, an existing Registered phone is moved to
        ''' Unregistered, and Banned or already Unregistered phones are reported without a write.
        ''' </summary>
        Public Function UnregisterPhone(customerNumber As String, licenseKey As String, phoneId As String) As ResponseStatus
            Dim _responseStatus As ResponseStatus = ResponseStatus.NotSet
            Dim _jugglerKey As JugglerKey = GetJugglerKey(licenseKey)
            If _jugglerKey.IsActive Then
                Dim _jugglerKeyPhoneID As JugglerKey.JugglerKeyPhoneID = Nothing
                ' Exit For takes the first matching row, whereas RegPhone and CheckRegisterPhone
                ' keep the last match.
                For Each mpID As JugglerKey.JugglerKeyPhoneID In _jugglerKey.PhoneIDs
                    If mpID.PhoneID = phoneId Then
                        _jugglerKeyPhoneID = mpID
                        Exit For
                    End If
                Next
                If _jugglerKeyPhoneID IsNot Nothing Then
                    If _jugglerKeyPhoneID.PhoneStatus = PhoneStatus.Banned Then
                        _responseStatus = ResponseStatus.Phone_banned
                    ElseIf _jugglerKeyPhoneID.PhoneStatus = PhoneStatus.Unregistered Then
                        _responseStatus = ResponseStatus.Phone_already_deregistered
                    ElseIf _jugglerKeyPhoneID.PhoneStatus = PhoneStatus.Registered Then
                        Dim fieldList As New List(Of FieldValue)
                        Dim _phoneStatus As PhoneStatus = PhoneStatus.Unregistered
                        fieldList.Add(New FieldValue("PhoneStatus", CInt(_phoneStatus)))
                        ' If the save fails, the result stays NotSet rather than a success code.
                        If (SQL2.SaveRow(_dbTableLicenseCodesPhoneIds, fieldList, "GUID", _jugglerKeyPhoneID.GUID, False)) Then
                            _responseStatus = ResponseStatus.Phone_deregisteration_succeeded
                        End If
                    End If
                Else
                    _responseStatus = ResponseStatus.Phone_license_combination_not_found
                End If
            Else
                _responseStatus = ResponseStatus.License_is_not_active
            End If
            Return _responseStatus
        End Function

        ''' <summary>
        ''' Unwiederruflich beenden... alle Fehler werden ignoriert.
        ''' </summary>
        Public Function UnregisterPhoneForceAdd(licenseKey As String, phoneId As String) As ResponseStatus
            ' Writes a new Unregistered phone row under a fresh GUID with no lookup of the key or
            ' any existing row. The final SaveRow argument here is True, where the other writes
            ' pass False.
            Dim _responseStatus As ResponseStatus = ResponseStatus.NotSet
            Dim fieldList As New List(Of FieldValue)
            fieldList.Add(New FieldValue("LicenseKey", licenseKey))
            fieldList.Add(New FieldValue("PhoneId", phoneId))
            fieldList.Add(New FieldValue("MD5", MD5.MD5Hash(phoneId)))
            fieldList.Add(New FieldValue("PhoneStatus", CInt(PhoneStatus.Unregistered)))
            If SQL2.SaveRow(_dbTableLicenseCodesPhoneIds, fieldList, "GUID", Common.NewGUID(32), True) Then
                _responseStatus = ResponseStatus.Phone_deregisteration_succeeded
            End If
            Return _responseStatus
        End Function

        ''' <summary>
        ''' Gives the key an end date _testVersionDays from now, both on the passed object and on
        ''' its stored row found by GUID. For example, with 30 test days the key ends 30 days after
        ''' the call. Once reloaded, the key counts as a test key and its counter is no longer
        ''' multiplied by Factor.
        ''' </summary>
        Public Function SetJugglerKeyValidUntil(ByRef jugglerKey As JugglerKey) As Boolean
            jugglerKey.ValidUntil = Now.AddDays(_testVersionDays)
            Dim fieldList As New List(Of FieldValue)
            fieldList.Add(New FieldValue("ValidUntil", jugglerKey.ValidUntil))
            Return SQL2.SaveRow(_dbTableLicenseCodes, fieldList, "GUID", jugglerKey.GUID, False)
        End Function

        ''' <summary>
        ''' Returns an empty string when either argument is empty. In Visual Basic, Nothing also
        ''' compares equal to "".
        ''' </summary>
        Public Function GetLicenseKey(customerNumber As String, phoneId As String) As String
            If customerNumber = "" Or phoneId = "" Then Return ""
            Dim myStb As New StringBuilder
            Dim sql As String() = {_dbTableLicenseCodes, _dbTableLicenseCodesPhoneIds}
            myStb.Append("SELECT KJP.LicenseKey")
            myStb.AppendFormat(" FROM {0} as KJ, {1} KJP", sql)
            myStb.AppendFormat(" WHERE KJ.CustomerNumber = '{0}'", SqlText(customerNumber))
            myStb.Append(" AND KJ.LicenseKey = KJP.LicenseKey")
            myStb.Append(" AND LENGTH(KJP.PhoneId)>0")
            myStb.AppendFormat(" AND KJP.PhoneId='{0}'", SqlText(phoneId))
            ' Rows are sorted newest first by RoboTimeStamp, so the scalar read comes from the
            ' latest matching phone row.
            myStb.Append(" ORDER BY KJP.RoboTimeStamp DESC")
            Return SELECT_SCALAR_FROM_TABLE(myStb.ToString, GetType(String))
        End Function

        ''' <summary>
        ''' Finds a key whose scheme matches and that has a phone row with this ID, with no filter
        ''' on activity, test flag or date.
        ''' </summary>
        Public Function GetExistingLicenseKey(LICID As String, schemeGUID As String) As String
            Dim myStb As New StringBuilder
            myStb.AppendFormat("SELECT LC.LicenseKey FROM {0} AS LC, {1} AS LCP", _dbTableLicenseCodes, _dbTableLicenseCodesPhoneIds)
            myStb.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            myStb.AppendFormat(" AND LC.SchemeGUID='{0}'", SqlText(schemeGUID))
            myStb.AppendFormat(" AND LCP.PhoneId='{0}'", SqlText(LICID))
            Return CStr(SQL2.GetScalar(myStb))
        End Function

        ''' <summary>
        ''' Adds to the lookup the conditions active, test key, and either no end date (year 1899)
        ''' or an end date not yet passed.
        ''' </summary>
        Public Function GetStillValidTestLicense(LICID As String, schemeGUID As String) As String
            Dim myStb As New StringBuilder
            myStb.AppendFormat("SELECT LC.LicenseKey FROM {0} AS LC, {1} AS LCP", _dbTableLicenseCodes, _dbTableLicenseCodesPhoneIds)
            myStb.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            myStb.AppendFormat(" AND LC.SchemeGUID='{0}'", SqlText(schemeGUID))
            myStb.AppendFormat(" AND LCP.PhoneId='{0}'", SqlText(LICID))
            myStb.Append(" AND LC.IsActive=1")
            myStb.Append(" AND LC.IsTestKey=1")
            ' Now is formatted with Common.MySqlDate so that it can be compared with ValidUntil
            ' inside the SQL text.
            myStb.AppendFormat(" AND (YEAR(ValidUntil)=1899 OR LC.ValidUntil>='{0}')", Common.MySqlDate(Now, True))
            Return CStr(SQL2.GetScalar(myStb))
        End Function

        ''' <summary>
        ''' The same lookup without the date condition, so an expired test key can still be
        ''' returned.
        ''' </summary>
        Public Function GetTestLicenseKey(LICID As String, schemeGUID As String) As String
            Dim myStb As New StringBuilder
            myStb.AppendFormat("SELECT LC.LicenseKey FROM {0} AS LC, {1} AS LCP", _dbTableLicenseCodes, _dbTableLicenseCodesPhoneIds)
            myStb.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            myStb.AppendFormat(" AND LC.SchemeGUID='{0}'", SqlText(schemeGUID))
            myStb.AppendFormat(" AND LCP.PhoneId='{0}'", SqlText(LICID))
            myStb.Append(" AND LC.IsActive=1")
            myStb.Append(" AND LC.IsTestKey=1")
            Return CStr(SQL2.GetScalar(myStb))
        End Function

        ''' <summary>
        ''' True when at least one license row of the scheme is joined to a phone row with this ID,
        ''' whatever its status, activity or date.
        ''' </summary>
        Public Function HasBrandLicense(LICID As String, schemeGUID As String) As Boolean
            Dim myStb As New StringBuilder
            myStb.AppendFormat("SELECT COUNT(*) FROM {0} AS LC, {1} AS LCP", _dbTableLicenseCodes, _dbTableLicenseCodesPhoneIds)
            myStb.Append(" WHERE LC.LicenseKey = LCP.LicenseKey")
            myStb.AppendFormat(" AND LC.SchemeGUID='{0}'", SqlText(schemeGUID))
            myStb.AppendFormat(" AND LCP.PhoneId='{0}'", SqlText(LICID))
            Dim cnt As Integer = CInt(SQL2.GetScalar(myStb))
            Return cnt > 0
        End Function
    End Class

    ''' <summary>
    ''' Test keys always get 1. Other keys get a multiplier that falls as the counter grows. For
    ''' example, 2 gives 2, 4 gives 1.5, 10 gives 1.35, 20 gives 1.2 and 21 gives 1.1; a counter of
    ''' 0 or below also gives 2.
    ''' </summary>
    Public Shared Function GetFactor(isTestKey As Boolean, licenseCounter As Integer) As Double
        Dim _factor As Double = 1
        If Not isTestKey Then
            If licenseCounter < 3 Then
                _factor = 2
            ElseIf licenseCounter < 6 Then
                _factor = 1.5
            ElseIf licenseCounter < 11 Then
                _factor = 1.35
            ElseIf licenseCounter < 21 Then
                _factor = 1.2
            Else
                _factor = 1.1
            End If
        End If
        Return _factor
    End Function
End Class
