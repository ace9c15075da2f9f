' Loads, checks and writes the encrypted licence file that configures this installation. Lic's
' constructor is the usual entry point: it calls ReadLicense, which gets a DataSet from
' ReadLicenseFile (read, decrypt, parse the XML). ReadLicense sends an old-layout file through
' ConvertLicense and reads it again, then copies the scalar values and the brand, primary-server,
' param, module, licensing and dalmetro tables into the caller's variables by reference. Writing
' runs the other way: SaveLicense and RewriteLicense call BuildLicenseStringBlock, which builds
' the XML under the element and attribute names the reader expects and then encrypts it. Reader
' and writer take the scalar element names from the same LicVars member names, so the two stay in
' step. GetParamValue and ModuleIsenabled answer lookups on a loaded licence.
Imports HelpersBrileVia.Common
Imports HelpersBrileVia.InOut
Imports HelpersBrileVia.XML.XmlBuilder
Imports HelpersBrileVia.XML
Imports HelpersAutoprov.HelpersNinjaTools
Imports System.IO
Imports System.Xml

''' <summary>
''' Holds only nested types and Shared members, with no instance state, so every call works only on
''' its arguments and the file it is given.
''' </summary>
Public Class XLicense

    ''' <summary>
    ''' Groups the enums used by the licence types; in two of them several names are aliases that
    ''' share one value.
    ''' </summary>
    Public Class Enums
        ''' <summary>
        ''' There are only two distinct values, Primary (0) and Fallback (1). Every other name is an
        ''' alias, so Slave = Fallback is True, and comparisons or a Select Case on the aliases
        ''' can't tell them apart.
        ''' </summary>
        Enum ServerType
            Primary = 0
            Fallback
            Master = Primary
            Slave = Fallback
            JavaFallBackServer = Fallback
            StreamToPrimary = Fallback
            redirectOtherServer = Fallback
        End Enum
        ''' <summary>
        ''' Outcome of reading a licence. NotSet (0) means no error, and Lic treats exactly that
        ''' value as a valid licence. The values set in this class are cannot_read_licence_file,
        ''' licence_file_is_empty, error_reading_xml_to_dataset, wrong_licence_file and
        ''' cpu_id_does_not_match.
        ''' </summary>
        Enum LicError
            NotSet = 0
            cannot_write_licence_file
            cannot_read_licence_file
            licence_file_is_empty
            error_reading_xml_to_dataset
            wrong_licence_file
            cpu_id_does_not_match
            licence_expired
            expected_CPU_ID
            expected_HOLDER_CPU_ID
            expected_SALT_KEY
            expected_SIMULTANEOUS_POLLS
            expected_POLL_TIMER
            expected_BRAND_ID
            expected_BRAND_NAME
            expected_AUTOPROV_URL
            expected_SETUP_DOWNLOAD_URL
        End Enum
        ''' <summary>
        ''' The underlying values are 1 for Contacts and 6 for ACS_Provisioning, and the other names
        ''' alias those two. ModuleIsenabled(license, Enums.Modules.APS) therefore finds a module
        ''' whose Name was parsed as acs_provisioning.
        ''' </summary>
        Enum Modules
            NotSet = 0
            Contacts = 1
            ACS_Provisioning = 6
            ibContacts = Contacts
            acsActive = ACS_Provisioning
            ibBlindTransfer = ACS_Provisioning
            APS = ACS_Provisioning
        End Enum
    End Class

    ''' <summary>
    ''' Settings for the periodic master-licence check. These field defaults apply when the licence
    ''' has no master_license_online_check table. ReadLicense repeats the same defaults for missing
    ''' columns, so a change to one set has to be made in the other as well.
    ''' </summary>
    Public Class LicMasterLicenseOnlineCheck
        Public Enabled As Boolean = True
        Public TimerMinutes As Integer = 30
        Public URL As String = "https://www.provisioning.example/NinjaAutoprov/services.aspx?check_master_license"
        Public MaxFailuresEnabled As Integer = 20
        ''' <summary>
        ''' BuildLicenseStringBlock writes this with the other fields as an attribute, so a counter
        ''' changed in memory lasts only if the licence is written again.
        ''' </summary>
        Public FailuresCounter As Integer = 0
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Copies the values as given, with no range checks. ReadLicense calls it with values taken
        ''' from the file.
        ''' </summary>
        Public Sub New(_enabled As Boolean, _timerMinutes As Integer, _URL As String, _maxFailuresEnabled As Integer, _failuresCounter As Integer)
            Enabled = _enabled
            TimerMinutes = _timerMinutes
            URL = _URL
            MaxFailuresEnabled = _maxFailuresEnabled
            FailuresCounter = _failuresCounter
        End Sub
    End Class

    ''' <summary>
    ''' One brand entry. ReadLicense fills it from the attributes of a brand row. A licence without
    ''' usable brand rows instead gets one enabled brand built from the brand_id, brand_name and
    ''' setup_download_url scalars; in that case TemplateURL holds the setup download URL.
    ''' </summary>
    Public Class LicBrand
        Public Enabled As Boolean
        Public BrandID As Integer
        Public BrandName As String
        Public TemplateURL As String
        Public Sub New(_enabled As Boolean, _brandID As Integer, _brandName As String, _templateURL As String)
            Enabled = _enabled
            BrandID = _brandID
            BrandName = _brandName
            TemplateURL = _templateURL
        End Sub
    End Class

    ''' <summary>
    ''' One primary-server entry. The parameterised constructor normalises AutoprovURL once, so
    ''' every instance built from the file carries a URL with a scheme and a trailing slash.
    ''' </summary>
    Public Class LicPrimaryServer
        Public Enabled As Boolean = False
        Public ServerGUID As String = ""
        Public AutoprovURL As String = ""
        Public Description As String = ""

        Public Sub New()
        End Sub
        Public Sub New(_enabled As Boolean, _serverGUID As String, _autoprovURL As String, _description As String)
            Enabled = _enabled
            ServerGUID = _serverGUID
            AutoprovURL = _autoprovURL
            Description = _description
            If AutoprovURL > "" Then
                If Not AutoprovURL.StartsWith("http") Then AutoprovURL = String.Format("http://{0}", AutoprovURL)
                If Not AutoprovURL.EndsWith("/") Then AutoprovURL &= "/"
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A name/value pair from the licence's param rows. Type is resolved once, here, from Name, and
    ''' GetParamValue later matches on Type alone.
    ''' </summary>
    Public Class LicParam
        Public Name As String
        Public Type As Params.Parameter
        Public Value As String
        Public Sub New(_name As String, _value As String)
            Name = _name
            Value = _value
            ' Compares Name, ignoring case, with the GetParamString(p, False) text of every
            ' Parameter value. The loop does not stop at a hit, so if two Parameter values give
            ' the same text the later one in enum order wins. With no hit, Type keeps its default
            ' (zero) value.
            If Name > "" Then
                For Each paramValue In [Enum].GetValues(GetType(Params.Parameter))
                    Dim p As Params.Parameter = paramValue
                    If Name.ToLower = params.GetParamString(p, False).ToLower Then
                        Type = p
                    End If
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Name is kept exactly as read. Type is set only for the two names matched below, ignoring
    ''' case, and every other name stays NotSet, so ModuleIsenabled finds such a module only when
    ''' asked for NotSet.
    ''' </summary>
    Public Class LicModule
        Public Name As String
        Public Type As Enums.Modules
        Public Enabled As Boolean
        Public Sub New(_name As String, _enabled As Boolean)
            Name = _name
            Enabled = _enabled
            Type = Enums.Modules.NotSet
            If Name > "" Then
                Select Case Name.ToLower
                    Case "contacts"
                        Type = Enums.Modules.Contacts
                    Case "acs_provisioning"
                        Type = Enums.Modules.ACS_Provisioning
                End Select
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Licensing-request settings. The parameterless constructor gives the state used when the
    ''' licence has no licensing rows: disabled, no intern request, no URL, no IPs and TrialDays 7.
    ''' </summary>
    Public Class LicLicensing
        Public Enabled As Boolean = False
        Public UseInternRequest As Boolean = False
        Public RequestURL As String = ""
        Public RequestRemoteIPs As New List(Of String)
        Public TrialDays As Integer = 7
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Takes the IP list as one string separated by semicolons. An input of a;;b; gives the two
        ''' entries a and b, because the empty pieces from doubled or trailing separators are
        ''' skipped.
        ''' </summary>
        Public Sub New(_enabled As Boolean, _useInternRequest As Boolean, _requestURL As String, _requestRemoteIPs As String, _trialDays As Integer)
            Enabled = _enabled
            UseInternRequest = _useInternRequest
            RequestURL = _requestURL
            RequestRemoteIPs = New List(Of String)
            TrialDays = _trialDays
            For Each ip In Split(_requestRemoteIPs, ";")
                If ip > "" Then RequestRemoteIPs.Add(ip)
            Next
            If RequestURL > "" Then If Not RequestURL.StartsWith("https://") Then RequestURL.Insert(0, "https://")
        End Sub
        ''' <summary>
        ''' ReadLicense uses this overload. The list passed in is stored by reference and not
        ''' copied, so a later change made through either reference is seen through both.
        ''' </summary>
        Public Sub New(_enabled As Boolean, _useInternRequest As Boolean, _requestURL As String, _requestRemoteIPs As List(Of String), _trialDays As Integer)
            Enabled = _enabled
            UseInternRequest = _useInternRequest
            RequestURL = _requestURL
            RequestRemoteIPs = _requestRemoteIPs
            If RequestRemoteIPs Is Nothing Then RequestRemoteIPs = New List(Of String) 'security => if not exist set as empty
            TrialDays = _trialDays
        End Sub
    End Class

    ''' <summary>
    ''' One dalmetro entry. ReadLicense creates one only for a row with a non-empty SchemeGUID, and
    ''' Description may be empty.
    ''' </summary>
    Public Class LicDalmetro
        Public SchemeGUID As String
        Public Description As String
        Public Sub New(_schemeGUID As String, _description As String)
            SchemeGUID = _schemeGUID
            Description = _description
        End Sub
    End Class

    ''' <summary>
    ''' The in-memory licence. All of its state is public fields. The constructor fills them by
    ''' passing them ByRef to ReadLicense, and RewriteLicense writes a Lic back to disk.
    ''' </summary>
    Public Class Lic
        ''' <summary>
        ''' Read from force_is_demo. When True the licence counts as demo even if it is valid; see
        ''' isDemoLicense.
        ''' </summary>
        Public forceIsDemo As Boolean
        Public enableBranding As Boolean
        Public allowDisablePolling As Boolean
        Public enableXWCGEchos As Boolean
        Public licenseDate As DateTime
        Public isDemoLicense As Boolean
        ''' <summary>
        ''' isDemoLicense and isValidLicence are not read from the file. The constructor computes
        ''' them from Err and forceIsDemo after reading.
        ''' </summary>
        Public isValidLicence As Boolean
        Public customerGUID As String
        Public cpuID As String
        ''' <summary>
        ''' cpuID is the licence's own CPU id list. holderCpuID holds the ids recorded for the
        ''' machine holding the licence, and ReadLicense replaces it with the current machine's ids
        ''' when enableUpdateLic is True.
        ''' </summary>
        Public holderCpuID As String
        Public saltKey As String
        Public serverType As Enums.ServerType
        Public serverGUID As String
        Public enableFallback As Boolean
        Public seats As Integer
        Public activatePollTimer As Boolean
        Public pollTimer As Integer
        Public autoprovURL As String
        Public fallbackAutoprovURL As String
        Public AppendIsDemoToPollFetchURL As Boolean
        Public MasterLicenseOnlineCheck As LicMasterLicenseOnlineCheck
        Public Brands As List(Of LicBrand)
        Public PrimaryServers As List(Of LicPrimaryServer)
        Public Params As List(Of LicParam)
        Public Modules As List(Of LicModule)
        Public Licensing As LicLicensing
        Public dalmeTro As List(Of LicDalmetro)

        ''' <summary>
        ''' Set only by a failure in ReadLicense or by the CPU check in the constructor, and stays
        ''' NotSet on success.
        ''' </summary>
        Public Err As Enums.LicError

        ''' <summary>
        ''' Reads the licence file ("" = licence.lic in the data folder) through ReadLicense;
        ''' enableUpdateLic rewrites it with this machine as holder. checkCpuId also requires the
        ''' holder's CPU id among the licence's ones. Any error leaves isValidLicence False and the
        ''' licence in demo state, with the error in Err.
        ''' </summary>
        Public Sub New(enableUpdateLic As Boolean, checkCpuId As Boolean, licenseFilePath As String)
            ' An empty path selects licence.lic in the application data folder, the same file
            ' RewriteLicense always writes.
            If licenseFilePath = "" Then licenseFilePath = Path.Combine(INI.AppDataFolder, "licence.lic")
            ' These objects must exist before ReadLicense runs, because it calls Clear on the
            ' lists and can exit early. After an early exit, these defaults (empty lists and the
            ' default licensing and online-check settings) are what the Lic keeps.
            MasterLicenseOnlineCheck = New LicMasterLicenseOnlineCheck
            Brands = New List(Of LicBrand)
            PrimaryServers = New List(Of LicPrimaryServer)
            Params = New List(Of LicParam)
            Modules = New List(Of LicModule)
            Licensing = New LicLicensing
            dalmeTro = New List(Of LicDalmetro)

            ' The fields are passed ByRef, so ReadLicense writes straight into this instance.
            ' After an early exit, every field it hasn't reached keeps its type default, such as
            ' Nothing for strings and 0 for seats.
            ReadLicense(licenseFilePath, enableUpdateLic, forceIsDemo, enableBranding, enableXWCGEchos, licenseDate, customerGUID, cpuID, holderCpuID, saltKey, serverType, serverGUID, enableFallback, seats, allowDisablePolling, activatePollTimer, pollTimer, autoprovURL, fallbackAutoprovURL, AppendIsDemoToPollFetchURL, MasterLicenseOnlineCheck, Brands, PrimaryServers, Params, Modules, Licensing, dalmeTro, Err)
            ' A file that can't be read stops ReadLicense before the brands: as for a licence without brand rows, the
            ' Lic holds one brand from the (empty) single-brand values, since callers read Brands(0).
            If Brands.Count = 0 Then Brands.Add(New LicBrand(True, 0, "", ""))
            ' AndAlso short-circuits, so IsValidCpuId runs only when reading succeeded, and a CPU
            ' mismatch never overwrites an earlier read error.
            If checkCpuId AndAlso Err = Enums.LicError.NotSet AndAlso Not Common.IsValidCpuId(cpuID, holderCpuID) Then Err = Enums.LicError.cpu_id_does_not_match

            isValidLicence = (Err = Enums.LicError.NotSet)
            ' The licence is demo when the file forces it or when it is invalid. For example,
            ' forceIsDemo True with a readable, matching file gives isValidLicence True and
            ' isDemoLicense True.
            isDemoLicense = forceIsDemo Or Not isValidLicence
        End Sub
    End Class

    ''' <summary>
    ''' Turns the file into a DataSet: it reads the text, decrypts it, trims it to start at the
    ''' first '&lt;' and parses it with DataSet.ReadXml. On failure it returns Nothing with err set.
    ''' On success err is left as it was.
    ''' </summary>
    Public Shared Function ReadLicenseFile(ByRef err As Enums.LicError, licenseFilePath As String) As DataSet
        Dim licenseDS As DataSet

        Dim errmess As String = ""
        ' Failure is detected only through errmess: any non-empty message counts as unreadable,
        ' whatever text comes back.
        Dim decryptedString As String = FileToString(errmess, Common.System_GetFilePath(licenseFilePath))
        If errmess > "" Then
            err = Enums.LicError.cannot_read_licence_file
            Return Nothing
        Else
            'check if string is not empty
            If decryptedString = "" Then
                ' The emptiness check runs before decryption, so an empty file is reported as
                ' licence_file_is_empty rather than as an XML error.
                err = Enums.LicError.licence_file_is_empty
                Return Nothing
            End If
        End If
        'decrypt the file
        decryptedString = DecryptString(decryptedString, "")
        'Remove some characters until the old license makes sense
        While decryptedString > "" AndAlso Not decryptedString.StartsWith("<")
            decryptedString = decryptedString.Substring(1)
        End While
        'create the DataSet
        licenseDS = New DataSet
        'read the xml to the DataSet
        Try
            ' ReadXml reads from a stream here, so the text is encoded as UTF-8 and the position
            ' is reset to 0 after writing. Without the reset, ReadXml would start at the end of
            ' the stream and find nothing to read.
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(decryptedString)

            Dim stream As New MemoryStream
            stream.Write(byteArray, 0, byteArray.Length)
            stream.Position = 0

            ' With no schema, ReadXml infers the tables. The root element name becomes
            ' DataSetName, elements that have attributes or child elements become tables, and
            ' their attributes and simple children become columns. ReadLicense relies on this for
            ' tables such as license, brand and param.
            licenseDS.ReadXml(stream)
            stream.Dispose()
            stream.Close()
        Catch ex As Exception
            ' Any exception from encoding or parsing ends up here, and the partly filled DataSet
            ' is discarded.
            err = Enums.LicError.error_reading_xml_to_dataset
            Return Nothing
        End Try

        Return licenseDS
    End Function

    ''' <summary>
    ''' Parses the licence into the caller's variables. Scalars come from the single license row,
    ''' and each optional table replaces its list (cleared first) or its object. A variable whose
    ''' source column is missing keeps the value it came in with. With enableUpdateLic the licence
    ''' is written back with this machine as holder.
    ''' </summary>
    Public Shared Sub ReadLicense(
        licenseFilePath As String,
        enableUpdateLic As Boolean,
        ByRef forceIsDemo As Boolean,
        ByRef enableBranding As Boolean,
        ByRef enableXWCGEchos As Boolean,
        ByRef licenseDate As DateTime,
        ByRef customerGUID As String,
        ByRef cpuID As String,
        ByRef holderCpuID As String,
        ByRef saltKey As String,
        ByRef serverType As Enums.ServerType,
        ByRef serverGUID As String,
        ByRef enableFallback As Boolean,
        ByRef seats As Integer,
        ByRef allowDisablePolling As Boolean,
        ByRef activatePollTimer As Boolean,
        ByRef pollTimer As Integer,
        ByRef autoprovURL As String,
        ByRef fallbackAutoprovURL As String,
        ByRef AppendIsDemoToPollFetchURL As Boolean,
        ByRef MasterLicenseOnlineCheck As LicMasterLicenseOnlineCheck,
        ByRef Brands As List(Of LicBrand),
        ByRef primaryServers As List(Of LicPrimaryServer),
        ByRef [params] As List(Of LicParam),
        ByRef modules As List(Of LicModule),
        ByRef licensing As LicLicensing,
        ByRef dalmeTro As List(Of LicDalmetro),
        ByRef err As Enums.LicError)

        ' ReadLicenseFile may already have set a specific err. The Nothing check below replaces it
        ' with cannot_read_licence_file for every read failure, including an empty file or an XML
        ' error.
        Dim licDS As DataSet = ReadLicenseFile(err, licenseFilePath)

        'check & convert old licence file
        If licDS Is Nothing Then
            err = Enums.LicError.cannot_read_licence_file
            Exit Sub
        Else
            'if old licence than convert & read again
            If licDS.DataSetName = "NinjaAutoprovLicence" Then
                ConvertLicense(licDS, licenseFilePath)
                'and read again partially
                licDS = ReadLicenseFile(err, licenseFilePath)
            End If
            'check if DataSet is valid
            If Not licDS.Tables.Contains("license") Then
                err = Enums.LicError.wrong_licence_file
                Exit Sub
            Else
                'readLicense into object
                Dim DTLicense As DataTable = licDS.Tables("license")
                If DTLicense.Rows.Count = 0 Then
                    err = Enums.LicError.wrong_licence_file
                    Exit Sub
                End If


                ' SetValue copies from row 0 only when the column exists. Each variable is passed
                ' ByRef as Object, so the cell value is converted back to the variable's own type
                ' on return; for example, a cell text of 1 becomes True for forceIsDemo.
                SetValue(forceIsDemo, DTLicense, AutoprovConsts.Intern.LicVars.force_is_demo)
                SetValue(enableBranding, DTLicense, AutoprovConsts.Intern.LicVars.enable_branding)
                SetValue(enableXWCGEchos, DTLicense, AutoprovConsts.Intern.LicVars.enable_xwcg_echos)
                SetValue(licenseDate, DTLicense, AutoprovConsts.Intern.LicVars.license_date)
                SetValue(customerGUID, DTLicense, AutoprovConsts.Intern.LicVars.customer_guid)
                SetValue(cpuID, DTLicense, AutoprovConsts.Intern.LicVars.cpu_id)
                SetValue(holderCpuID, DTLicense, AutoprovConsts.Intern.LicVars.holder_cpu_id)
                SetValue(saltKey, DTLicense, AutoprovConsts.Intern.LicVars.salt_key)
                SetValue(serverType, DTLicense, AutoprovConsts.Intern.LicVars.server_type)
                SetValue(serverGUID, DTLicense, AutoprovConsts.Intern.LicVars.server_guid)
                SetValue(enableFallback, DTLicense, AutoprovConsts.Intern.LicVars.enable_fallback)
                SetValue(seats, DTLicense, AutoprovConsts.Intern.LicVars.seats)
                SetValue(allowDisablePolling, DTLicense, AutoprovConsts.Intern.LicVars.allow_disable_polling)
                SetValue(activatePollTimer, DTLicense, AutoprovConsts.Intern.LicVars.activate_poll_timer)
                SetValue(pollTimer, DTLicense, AutoprovConsts.Intern.LicVars.poll_timer)
                SetValue(autoprovURL, DTLicense, AutoprovConsts.Intern.LicVars.autoprov_url)
                SetValue(fallbackAutoprovURL, DTLicense, AutoprovConsts.Intern.LicVars.fallback_autoprov_url)
                SetValue(AppendIsDemoToPollFetchURL, DTLicense, AutoprovConsts.Intern.LicVars.append_is_demo_to_poll_fetch_url)

                'MasterLicenseOnlineCheck
                MasterLicenseOnlineCheck = New LicMasterLicenseOnlineCheck
                If licDS.Tables.Contains("master_license_online_check") Then
                    Dim DTMasterLicenseOnlineCheck As DataTable = licDS.Tables("master_license_online_check")
                    ' Only the first row is read. Each missing column keeps its local default, and
                    ' these defaults match LicMasterLicenseOnlineCheck's own field defaults.
                    If DTMasterLicenseOnlineCheck.Rows.Count > 0 Then

                        'Set Default values if not exist in XML
                        Dim enabled As Boolean = True
                        Dim timerMinutes As Integer = 30
                        Dim URL As String = "https://www.provisioning.example/NinjaAutoprov/services.aspx?check_master_license"
                        Dim MaxFailuresEnabled As Integer = 20
                        Dim FailuresCounter As Integer = 0

                        ' Each cell is converted implicitly to the type of its local. A value that
                        ' can't be converted throws out of ReadLicense, since nothing here catches
                        ' it.
                        If DTMasterLicenseOnlineCheck.Columns.Contains("enabled") Then enabled = DTMasterLicenseOnlineCheck.Rows(0)("enabled")
                        If DTMasterLicenseOnlineCheck.Columns.Contains("timer") Then timerMinutes = DTMasterLicenseOnlineCheck.Rows(0)("timer")
                        If DTMasterLicenseOnlineCheck.Columns.Contains("url") Then URL = DTMasterLicenseOnlineCheck.Rows(0)("url")
                        If DTMasterLicenseOnlineCheck.Columns.Contains("max_failures_enabled") Then MaxFailuresEnabled = DTMasterLicenseOnlineCheck.Rows(0)("max_failures_enabled")
                        If DTMasterLicenseOnlineCheck.Columns.Contains("failures_counter") Then FailuresCounter = DTMasterLicenseOnlineCheck.Rows(0)("failures_counter")

                        MasterLicenseOnlineCheck = New LicMasterLicenseOnlineCheck(enabled, timerMinutes, URL, MaxFailuresEnabled, FailuresCounter)
                    End If
                End If

                'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands 'Brands
                Brands.Clear()
                If licDS.Tables.Contains("brand") Then
                    Dim DTBrands As DataTable = licDS.Tables("brand")
                    ' Rows are read only when all four attribute columns exist. A brand table
                    ' missing any one of them is ignored entirely, and the single-brand fallback
                    ' below applies.
                    If DTBrands.Columns.Contains("enabled") _
                        And DTBrands.Columns.Contains("brand_id") _
                        And DTBrands.Columns.Contains("brand_name") _
                        And DTBrands.Columns.Contains("brand_template_url") _
                    Then
                        For Each row As DataRow In DTBrands.Rows
                            Brands.Add(New LicBrand(
                                       row.Item("enabled"),
                                       row.Item("brand_id"),
                                       row.Item("brand_name"),
                                       row.Item("brand_template_url")
                                   ))
                        Next
                    End If
                End If
                ' The fallback builds one enabled brand from the brand_id, brand_name and
                ' setup_download_url scalars. Each one keeps its local default (0 or empty) when
                ' its column is missing, so a Lic always ends up with at least one brand.
                If Brands.Count = 0 Then '=> the licence has been read with a previous version
                    Dim brandID As Integer = 0
                    Dim brandName As String = ""
                    Dim setupDownloadURL As String = ""
                    SetValue(brandID, DTLicense, AutoprovConsts.Intern.LicVars.brand_id)
                    SetValue(brandName, DTLicense, AutoprovConsts.Intern.LicVars.brand_name)
                    SetValue(setupDownloadURL, DTLicense, AutoprovConsts.Intern.LicVars.setup_download_url)

                    Brands.Add(New LicBrand(True, brandID, brandName, setupDownloadURL))
                End If


                'PrimaryServer 'PrimaryServer 'PrimaryServer 'PrimaryServer 'PrimaryServer 'PrimaryServer 'PrimaryServer 'PrimaryServer 'PrimaryServer 'PrimaryServer 
                primaryServers.Clear()
                ' The list was emptied just above. Rows are read only when all four columns exist,
                ' and each LicPrimaryServer normalises its URL as it is constructed.
                If licDS.Tables.Contains("primary_server") Then
                    Dim DTprimaryServers As DataTable = licDS.Tables("primary_server")
                    If DTprimaryServers.Columns.Contains("enabled") _
                        And DTprimaryServers.Columns.Contains("server_guid") _
                        And DTprimaryServers.Columns.Contains("autoprov_url") _
                        And DTprimaryServers.Columns.Contains("description") _
                    Then
                        For Each row As DataRow In DTprimaryServers.Rows
                            primaryServers.Add(New LicPrimaryServer(
                                               row.Item("enabled"),
                                               row.Item("server_guid"),
                                               row.Item("autoprov_url"),
                                               row.Item("description")
                                           ))
                        Next
                    End If
                End If


                'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params 'Params
                [params].Clear()
                ' Each row becomes a LicParam whose Type is resolved from its name. Rows are read
                ' only when both the name and value columns exist.
                If licDS.Tables.Contains("param") Then
                    Dim DTParams As DataTable = licDS.Tables("param")
                    If DTParams.Columns.Contains("name") _
                        And DTParams.Columns.Contains("value") _
                    Then
                        For Each row As DataRow In DTParams.Rows
                            [params].Add(New LicParam(
                                       row.Item("name"),
                                       row.Item("value")
                                   ))
                        Next
                    End If
                End If


                'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules 'Modules
                modules.Clear()
                ' Each row becomes a LicModule whose Type is resolved from its name. Rows are read
                ' only when both the name and enabled columns exist.
                If licDS.Tables.Contains("module") Then
                    Dim DTModules As DataTable = licDS.Tables("module")
                    If DTModules.Columns.Contains("name") _
                        And DTModules.Columns.Contains("enabled") _
                    Then
                        For Each row As DataRow In DTModules.Rows
                            modules.Add(New LicModule(
                                       row.Item("name"),
                                       row.Item("enabled")
                                   ))
                        Next
                    End If
                End If


                'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing 'Licensing
                If licDS.Tables.Contains("licensing") Then
                    'multiple licence is possible => read the first
                    Dim DTLicensing As DataTable = licDS.Tables("licensing")
                    ' Only row 0 is used. When the table is missing or empty, the licensing object
                    ' passed in is left as it is; for a Lic, that is the default from
                    ' LicLicensing's parameterless constructor.
                    If DTLicensing.Rows.Count > 0 Then
                        Dim enabled As Boolean = False
                        Dim useInternRequest As Boolean = False
                        Dim requestURL As String = ""
                        Dim trialDays As Integer = 7 'default for first days of trial

                        If DTLicensing.Columns.Contains("enabled") Then enabled = DTLicensing.Rows(0).Item("enabled")
                        If DTLicensing.Columns.Contains("use_intern_request") Then useInternRequest = DTLicensing.Rows(0).Item("use_intern_request")
                        If DTLicensing.Columns.Contains("request_url") Then requestURL = DTLicensing.Rows(0).Item("request_url")
                        If DTLicensing.Columns.Contains("trial_days") Then trialDays = DTLicensing.Rows(0).Item("trial_days")

                        Dim requestRemoteIPs As New List(Of String)
                        ' The remote IPs come from their own inferred table: repeated text-only
                        ' request_remote_ip elements give a column named request_remote_ip_Text.
                        ' Every row of that table is collected, whichever licensing row it belongs
                        ' to.
                        If licDS.Tables.Contains("request_remote_ip") Then
                            Dim DTReqIPs As DataTable = licDS.Tables("request_remote_ip")
                            If DTReqIPs.Columns.Contains("request_remote_ip_Text") _
                            Then
                                For Each row As DataRow In DTReqIPs.Rows
                                    requestRemoteIPs.Add(row.Item("request_remote_ip_Text"))
                                Next
                            End If
                        End If

                        ' Builds a new object. The list overload keeps requestRemoteIPs by
                        ' reference, so the list built above becomes the licence's list.
                        licensing = New LicLicensing(
                                            enabled,
                                            useInternRequest,
                                            requestURL,
                                            requestRemoteIPs,
                                            trialDays)
                    End If
                End If

                'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 'dalmeTro 
                dalmeTro.Clear()
                ' Rows are read only when both columns exist. A Nothing or DBNull cell reads as
                ' empty, and a row whose schemeGUID is empty is dropped.
                If licDS.Tables.Contains("dalmetro") Then
                    Dim DTnFon As DataTable = licDS.Tables("dalmetro")
                    If DTnFon.Columns.Contains("schemeGUID") _
                        And DTnFon.Columns.Contains("description") _
                    Then
                        For Each row As DataRow In DTnFon.Rows
                            Dim schemeGUID As String = ""
                            Dim description As String = ""

                            If Not row("schemeGUID") Is Nothing AndAlso Not row("schemeGUID") Is DBNull.Value Then schemeGUID = row("schemeGUID")
                            If Not row("description") Is Nothing AndAlso Not row("description") Is DBNull.Value Then description = row("description")
                            If schemeGUID > "" Then dalmeTro.Add(New LicDalmetro(schemeGUID, description))
                        Next
                    End If
                End If

                'write to file if is update
                If enableUpdateLic Then
                    ' This machine's CPU ids, joined with semicolons, become the holder before the
                    ' rewrite. The CPU check in Lic's constructor therefore receives these ids as
                    ' holderCpuID.
                    holderCpuID = ArrayToString(GetCPUID(), ";")
                    ' Writes the values just read, with the new holder, back to the same path in
                    ' the new layout through BuildLicenseStringBlock.
                    SaveLicense(licenseFilePath, forceIsDemo, enableBranding, enableXWCGEchos, licenseDate, customerGUID, cpuID, holderCpuID, saltKey, serverType, serverGUID, enableFallback, seats, allowDisablePolling, activatePollTimer, pollTimer, autoprovURL, fallbackAutoprovURL, AppendIsDemoToPollFetchURL, MasterLicenseOnlineCheck, Brands, primaryServers, params, modules, licensing, dalmeTro)
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' The element names are the enum member names. Renaming a LicVars member therefore changes the
    ''' file format, and SetValue would no longer find the column in files already written.
    ''' </summary>
    Private Shared Function GetLicVarString(licVar As AutoprovConsts.Intern.LicVars) As String
        Return [Enum].GetName(GetType(AutoprovConsts.Intern.LicVars), licVar)
    End Function

    ''' <summary>
    ''' Builds the new-layout licence XML and returns it encrypted. Scalars are child elements of
    ''' license, with booleans written as 1 or 0. List items are attribute-only elements under
    ''' wrapper elements, which ReadXml later infers as the tables ReadLicense reads.
    ''' masterLicenseOnlineCheck, licensing and every list must be non-Nothing, since each is
    ''' dereferenced or iterated.
    ''' </summary>
    Public Shared Function BuildLicenseStringBlock(
        force_is_demo As Boolean,
        enable_branding As Boolean,
        enable_xwcg_echos As Boolean,
        license_date As DateTime,
        customer_guid As String,
        cpu_id As String,
        holder_cpu_id As String,
        salt_key As String,
        server_type As XLicense.Enums.ServerType,
        server_guid As String,
        enable_fallback As Boolean,
        seats As Integer,
        allow_disable_polling As Boolean,
        activate_poll_timer As Boolean,
        poll_timer As Integer,
        autoprov_url As String,
        fallback_autoprov_url As String,
        append_is_demo_to_poll_fetch_url As Boolean,
        masterLicenseOnlineCheck As LicMasterLicenseOnlineCheck,
        brands As List(Of LicBrand),
        primaryServers As List(Of LicPrimaryServer),
        params As List(Of LicParam),
        modules As List(Of LicModule),
        licensing As LicLicensing,
        dalmeTro As List(Of LicDalmetro)) As String

        ' The root name must differ from the old-layout name that ReadLicense checks; otherwise
        ' every read would send the file through ConvertLicense.
        Dim xDoc As XmlDocument = XmlInitXmlDoc("NinjaAutoprovLicense")


        ' ChildNodes(1) is taken as the root element, which requires XmlInitXmlDoc to place
        ' exactly one node, such as an XML declaration, before it.
        Dim xRoot As XmlNode = XmlAppendNode(xDoc, xDoc.ChildNodes(1), "license", "")
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.force_is_demo), IIf(force_is_demo, 1, 0))
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.enable_branding), IIf(enable_branding, 1, 0))
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.enable_xwcg_echos), IIf(enable_xwcg_echos, 1, 0))
        ' Written as year-month-day, a T, then hours, minutes and seconds, with no fractional
        ' seconds or time zone. SetValue converts the cell back into licenseDate when the file is
        ' read.
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.license_date), Format(license_date, "yyyy-MM-ddTHH:mm:ss"))
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.customer_guid), customer_guid)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.cpu_id), cpu_id)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.holder_cpu_id), holder_cpu_id)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.salt_key), salt_key)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.server_type), server_type)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.server_guid), server_guid)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.enable_fallback), IIf(enable_fallback, 1, 0))
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.seats), seats)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.allow_disable_polling), IIf(allow_disable_polling, 1, 0))
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.activate_poll_timer), IIf(activate_poll_timer, 1, 0))
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.poll_timer), poll_timer)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.autoprov_url), autoprov_url)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.fallback_autoprov_url), fallback_autoprov_url)
        XmlAppendNode(xDoc, xRoot, GetLicVarString(AutoprovConsts.Intern.LicVars.append_is_demo_to_poll_fetch_url), IIf(append_is_demo_to_poll_fetch_url, 1, 0))
        ' The online-check settings are attributes of a single element. ReadLicense reads them
        ' from the first row of the inferred master_license_online_check table.
        Dim attributes As New List(Of XmlBuilder.XmlNodeAttribute)
        attributes.Add(New XmlBuilder.XmlNodeAttribute("enabled", IIf(masterLicenseOnlineCheck.Enabled, 1, 0)))
        attributes.Add(New XmlBuilder.XmlNodeAttribute("timer", masterLicenseOnlineCheck.TimerMinutes))
        attributes.Add(New XmlBuilder.XmlNodeAttribute("url", masterLicenseOnlineCheck.URL))
        attributes.Add(New XmlBuilder.XmlNodeAttribute("max_failures_enabled", masterLicenseOnlineCheck.MaxFailuresEnabled))
        attributes.Add(New XmlBuilder.XmlNodeAttribute("failures_counter", masterLicenseOnlineCheck.FailuresCounter))
        Dim xMasterLicenseOnlineCheck As XmlNode = XmlAppendNode(xDoc, xRoot, "master_license_online_check", attributes, "")

        ' Each brand is one attribute-only element under the brands wrapper. The four attribute
        ' names must match the columns ReadLicense requires before it reads any brand.
        Dim xBrands As XmlNode = XmlAppendNode(xDoc, xRoot, "brands", "")
        For Each brand As LicBrand In brands
            Dim attributes1 As New List(Of XmlBuilder.XmlNodeAttribute)
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("enabled", IIf(brand.Enabled, 1, 0)))
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("brand_id", brand.BrandID))
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("brand_name", brand.BrandName))
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("brand_template_url", brand.TemplateURL))
            Dim xBrand As XmlNode = XmlAppendNode(xDoc, xBrands, "brand", attributes1, "")
        Next

        ' Primary servers are written with the URL exactly as stored. Objects built by
        ' LicPrimaryServer's parameterised constructor already carry the normalised form.
        Dim xPrimaryServers As XmlNode = XmlAppendNode(xDoc, xRoot, "primary_servers", "")
        For Each primaryServer As LicPrimaryServer In primaryServers
            Dim attributes1 As New List(Of XmlBuilder.XmlNodeAttribute)
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("enabled", IIf(primaryServer.Enabled, 1, 0)))
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("server_guid", primaryServer.ServerGUID))
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("autoprov_url", primaryServer.AutoprovURL))
            attributes1.Add(New XmlBuilder.XmlNodeAttribute("description", primaryServer.Description))
            Dim xPrimaryServer As XmlNode = XmlAppendNode(xDoc, xPrimaryServers, "primary_server", attributes1, "")
        Next

        Dim xParams As XmlNode = XmlAppendNode(xDoc, xRoot, "params", "")
        For Each param As LicParam In params
            Dim attributesParams As New List(Of XmlBuilder.XmlNodeAttribute)
            attributesParams.Add(New XmlBuilder.XmlNodeAttribute("name", param.Name))
            attributesParams.Add(New XmlBuilder.XmlNodeAttribute("value", param.Value))
            Dim xParam As XmlNode = XmlAppendNode(xDoc, xParams, "param", attributesParams, "")
        Next

        Dim xModules As XmlNode = XmlAppendNode(xDoc, xRoot, "modules", "")
        For Each module_ As LicModule In modules
            Dim attributesModule As New List(Of XmlBuilder.XmlNodeAttribute)
            attributesModule.Add(New XmlBuilder.XmlNodeAttribute("name", module_.Name))
            attributesModule.Add(New XmlBuilder.XmlNodeAttribute("enabled", IIf(module_.Enabled, 1, 0)))
            Dim xModule As XmlNode = XmlAppendNode(xDoc, xModules, "module", attributesModule, "")
        Next


        ' Licensing is one element whose attributes are read from the first licensing row. Its IP
        ' list is nested inside it.
        Dim attributes2 As New List(Of XmlBuilder.XmlNodeAttribute)
        attributes2.Add(New XmlBuilder.XmlNodeAttribute("enabled", IIf(licensing.Enabled, 1, 0)))
        attributes2.Add(New XmlBuilder.XmlNodeAttribute("use_intern_request", IIf(licensing.UseInternRequest, 1, 0)))
        attributes2.Add(New XmlBuilder.XmlNodeAttribute("request_url", licensing.RequestURL))
        attributes2.Add(New XmlBuilder.XmlNodeAttribute("trial_days", licensing.TrialDays))
        Dim xLicensing As XmlNode = XmlAppendNode(xDoc, xRoot, "licensing", attributes2, "")
        ' The IPs are text-only children, which ReadXml infers as the request_remote_ip table with
        ' a request_remote_ip_Text column. That is the column ReadLicense reads.
        Dim xRequestRemoteIPs As XmlNode = XmlAppendNode(xDoc, xLicensing, "request_remote_ips", "")
        For Each ip As String In licensing.RequestRemoteIPs
            XmlAppendNode(xDoc, xRequestRemoteIPs, "request_remote_ip", ip)
        Next

        ' The wrapper and its items share the name dalmetro. ReadLicense looks for a dalmetro
        ' table that has schemeGUID and description columns.
        Dim xnFon As XmlNode = XmlAppendNode(xDoc, xRoot, "dalmetro", "")
        For Each dalmeTroItem As LicDalmetro In dalmeTro
            Dim attributes3 As New List(Of XmlBuilder.XmlNodeAttribute)
            attributes3.Add(New XmlBuilder.XmlNodeAttribute("schemeGUID", dalmeTroItem.SchemeGUID))
            attributes3.Add(New XmlBuilder.XmlNodeAttribute("description", dalmeTroItem.Description))
            Dim xnFonItem As XmlNode = XmlAppendNode(xDoc, xnFon, "dalmetro", attributes3, "")
        Next


        ' The whole document, declaration included, is encrypted as one string. The returned text
        ' is exactly what SaveLicense and RewriteLicense write to disk.
        Dim saveString As String = xDoc.OuterXml
        saveString = EncryptString(saveString, "LICENSE_ENCRYPTION_KEY_PLACEHOLDER")
        Return saveString

    End Function
    ''' <summary>
    ''' Writes a Lic's current fields back in the new layout. It always writes to licence.lic in the
    ''' application data folder, whatever path the Lic was read from.
    ''' </summary>
    Public Shared Sub RewriteLicense(license As Lic)
        Dim content As String

        content = BuildLicenseStringBlock(
            license.forceIsDemo,
            license.enableBranding,
            license.enableXWCGEchos,
            license.licenseDate,
            license.customerGUID,
            license.cpuID,
            license.holderCpuID,
            license.saltKey,
            license.serverType,
            license.serverGUID,
            license.enableFallback,
            license.seats,
            license.allowDisablePolling,
            license.activatePollTimer,
            license.pollTimer,
            license.autoprovURL,
            license.fallbackAutoprovURL,
            license.AppendIsDemoToPollFetchURL,
            license.MasterLicenseOnlineCheck,
            license.Brands,
            license.PrimaryServers,
            license.Params,
            license.Modules,
            license.Licensing,
            license.dalmeTro)

        Dim errmess As String = ""
        Dim filePath As String
        filePath = Path.Combine(INI.AppDataFolder, "licence.lic")
        WriteTextData(Common.System_GetFilePath(filePath), content, errmess)

    End Sub

    ''' <summary>
    ''' An XmlWriter-based builder for the same element layout, without the force_is_demo,
    ''' append_is_demo_to_poll_fetch_url, master-licence-check or dalmetro elements. It normalises
    ''' both autoprov URLs before writing, which BuildLicenseStringBlock does not do for the
    ''' scalars.
    ''' </summary>
    Public Shared Function BuildLicenseStringBlock___OLD(enable_branding As Boolean, enable_xwcg_echos As Boolean, license_date As DateTime, customer_guid As String, cpu_id As String, holderCpuId As String, salt_key As String, server_type As XLicense.Enums.ServerType, server_guid As String, enable_fallback As Boolean, seats As Integer, allow_disable_polling As Boolean, activate_poll_timer As Boolean, poll_timer As Integer, autoprov_url As String, fallback_autoprov_url As String, brands As List(Of LicBrand), primaryServers As List(Of LicPrimaryServer), params As List(Of LicParam), modules As List(Of LicModule), licensing As LicLicensing) As String
        Dim imputData As MemoryStream = New MemoryStream
        Dim tSettings As XmlWriterSettings = New XmlWriterSettings
        tSettings.Indent = True
        tSettings.Encoding = System.Text.Encoding.UTF8
        ' Writes indented UTF-8 into the memory stream. Closing the writer at the end flushes it,
        ' so ToArray sees the complete document.
        Dim writer As XmlWriter = XmlWriter.Create(imputData, tSettings)
        With writer
            Dim brand As LicBrand
            Dim primaryServer As LicPrimaryServer
            Dim param As LicParam
            Dim module_ As LicModule
            .WriteStartDocument()
                .WriteStartElement("NinjaAutoprovLicense")
                    .WriteStartElement("license")
                    'control the autoprov_url and fallback_autoprov_url before save to xml file
                        If autoprov_url > "" Then
                            If Not autoprov_url.StartsWith("http") Then autoprov_url = String.Format("http://{0}", autoprov_url)
                            If Not autoprov_url.EndsWith("/") Then autoprov_url &= "/"
                        End If
                        If fallback_autoprov_url > "" Then
                            If Not fallback_autoprov_url.StartsWith("http") Then fallback_autoprov_url = String.Format("http://{0}", fallback_autoprov_url)
                            If Not fallback_autoprov_url.EndsWith("/") Then fallback_autoprov_url &= "/"
                        End If

                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.enable_branding, IIf(enable_branding, 1, 0))
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.enable_xwcg_echos, IIf(enable_xwcg_echos, 1, 0))
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.license_date, Format(license_date, "yyyy-MM-ddTHH:mm:ss"))
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.customer_guid, customer_guid)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.cpu_id, cpu_id)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.holder_cpu_id, holderCpuId)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.salt_key, salt_key)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.server_type, server_type)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.server_guid, server_guid)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.enable_fallback, IIf(enable_fallback, 1, 0))
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.seats, seats)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.allow_disable_polling, IIf(allow_disable_polling, 1, 0))
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.activate_poll_timer, IIf(activate_poll_timer, 1, 0))
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.poll_timer, poll_timer)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.autoprov_url, autoprov_url)
                        WriteLicNode(writer, AutoprovConsts.Intern.LicVars.fallback_autoprov_url, fallback_autoprov_url)
                        'write brands nodes
                        .WriteStartElement("brands")
                            For Each brand In brands
                                WriteLicNode_brand(writer, brand)
                            Next
                        .WriteEndElement()
                        'write primary_servers nodes
                        .WriteStartElement("primary_servers")
                        For Each primaryServer In primaryServers
                            WriteLicNode_primaryServer(writer, primaryServer)
                        Next
                        .WriteEndElement()
                        'write params nodes
                        .WriteStartElement("params")
                            For Each param In params
                                WriteLicNode_param(writer, param)
                            Next
                        .WriteEndElement()
                        'write modules nodes
                        .WriteStartElement("modules")
                        For Each module_ In modules
                            WriteLicNode_module(writer, module_)
                        Next
                        .WriteEndElement()
                        WriteLicNode_licensing(writer, licensing)
                    .WriteEndElement()
                .WriteEndElement()
            .WriteEndDocument()
            .Close()
        End With

        Dim byteArray() As Byte = imputData.ToArray
        imputData.Close()
        imputData.Dispose()

        Dim saveString As String = ByteArrayToString(byteArray, System.Text.Encoding.UTF8)
        'Remove some characters until the xml declaration
        While saveString > "" AndAlso Not saveString.StartsWith("<?xml")
            saveString = saveString.Substring(1)
        End While

        'encrypt the file
        ' reverse of decrypt
        saveString = EncryptString(saveString, "LICENSE_ENCRYPTION_KEY_PLACEHOLDER")

        Return saveString
    End Function

    ''' <summary>
    ''' Serialises with BuildLicenseStringBlock and writes the result to licenseFilePath.
    ''' ReadLicense and ConvertLicense call it with the same path they read from, so the file is
    ''' replaced in place.
    ''' </summary>
    Public Shared Sub SaveLicense(
    licenseFilePath As String,
    force_is_demo As Boolean,
    enable_branding As Boolean,
    enable_xwcg_echos As Boolean,
    license_date As DateTime,
    customer_guid As String,
    cpu_id As String,
    holderCpuId As String,
    salt_key As String,
    server_type As XLicense.Enums.ServerType,
    server_guid As String,
    enable_fallback As Boolean,
    seats As Integer,
    allow_disable_poll As Boolean,
    activate_poll_timer As Boolean,
    poll_timer As Integer,
    autoprov_url As String,
    fallback_autoprov_url As String,
    append_is_demo_to_poll_fetch_url As Boolean,
    master_license_online_check As LicMasterLicenseOnlineCheck,
    brands As List(Of LicBrand),
    primaryServers As List(Of LicPrimaryServer),
    params As List(Of LicParam),
    modules As List(Of LicModule),
    licensing As LicLicensing,
    dalmeTro As List(Of LicDalmetro))

        Dim content As String = ""
        content = BuildLicenseStringBlock(force_is_demo, enable_branding, enable_xwcg_echos, license_date, customer_guid, cpu_id, holderCpuId, salt_key, server_type, server_guid, enable_fallback, seats, allow_disable_poll, activate_poll_timer, poll_timer, autoprov_url, fallback_autoprov_url, append_is_demo_to_poll_fetch_url, master_license_online_check, brands, primaryServers, params, modules, licensing, dalmeTro)


        'Write to the file
        Dim errmess As String = ""
        WriteTextData(Common.System_GetFilePath(licenseFilePath), content, errmess)
    End Sub
    ''' <summary>
    ''' Writes one scalar element named after the enum member, matching GetLicVarString. Numbers and
    ''' IIf results are converted to the String parameter at each call.
    ''' </summary>
    Private Shared Sub WriteLicNode(ByRef xmlWriter As XmlWriter, licVar As AutoprovConsts.Intern.LicVars, value As String)
        Dim elementName As String = [Enum].GetName(GetType(AutoprovConsts.Intern.LicVars), licVar)
        With xmlWriter
            .WriteStartElement(elementName)
            .WriteString(value)
            .WriteEndElement()
        End With
    End Sub
    ''' <summary>
    ''' Uses the same four attribute names that ReadLicense requires before it reads any brand row.
    ''' </summary>
    Private Shared Sub WriteLicNode_brand(ByRef xmlWriter As XmlWriter, brand As LicBrand)
        With xmlWriter
            .WriteStartElement("brand")
            .WriteAttributeString("enabled", IIf(brand.Enabled, 1, 0))
            .WriteAttributeString("brand_id", brand.BrandID)
            .WriteAttributeString("brand_name", brand.BrandName)
            .WriteAttributeString("brand_template_url", brand.TemplateURL)
            .WriteEndElement()
        End With
    End Sub
    ''' <summary>
    ''' Normalises a local copy of the URL, so the LicPrimaryServer itself is unchanged. Because the
    ''' constructor already normalises, this affects only objects whose AutoprovURL was set after
    ''' construction.
    ''' </summary>
    Private Shared Sub WriteLicNode_primaryServer(ByRef xmlWriter As XmlWriter, primaryServer As LicPrimaryServer)
        Dim url As String = primaryServer.AutoprovURL
        If url > "" Then
            If Not url.StartsWith("http") Then url = String.Format("http://{0}", url)
            If Not url.EndsWith("/") Then url &= "/"
        End If

        With xmlWriter
            .WriteStartElement("primary_server")
            .WriteAttributeString("enabled", IIf(primaryServer.Enabled, 1, 0))
            .WriteAttributeString("server_guid", primaryServer.ServerGUID)
            .WriteAttributeString("autoprov_url", url)
            .WriteAttributeString("description", primaryServer.Description)
            .WriteEndElement()
        End With
    End Sub
    Private Shared Sub WriteLicNode_param(ByRef xmlWriter As XmlWriter, param As LicParam)
        With xmlWriter
            .WriteStartElement("param")
            .WriteAttributeString("name", param.Name)
            .WriteAttributeString("value", param.Value)
            .WriteEndElement()
        End With
    End Sub
    Private Shared Sub WriteLicNode_module(ByRef xmlWriter As XmlWriter, module_ As LicModule)
        With xmlWriter
            .WriteStartElement("module")
            .WriteAttributeString("name", module_.Name)
            .WriteAttributeString("enabled", IIf(module_.Enabled, 1, 0))
            .WriteEndElement()
        End With
    End Sub
    ''' <summary>
    ''' The nested request_remote_ips and request_remote_ip structure is the same one
    ''' BuildLicenseStringBlock writes and ReadLicense reads.
    ''' </summary>
    Private Shared Sub WriteLicNode_licensing(ByRef xmlWriter As XmlWriter, licensing As LicLicensing)
        Dim url As String = licensing.RequestURL
        If url > "" Then
            If Not url.StartsWith("https://") Then url.Insert(0, "https://")
        End If

        With xmlWriter
            .WriteStartElement("licensing")
            .WriteAttributeString("enabled", IIf(licensing.Enabled, 1, 0))
            .WriteAttributeString("use_intern_request", IIf(licensing.UseInternRequest, 1, 0))
            .WriteAttributeString("request_url", url)
            .WriteAttributeString("trial_days", licensing.TrialDays)
            .WriteStartElement("request_remote_ips")
            For Each ip As String In licensing.RequestRemoteIPs
                .WriteStartElement("request_remote_ip")
                .WriteValue(ip)
                .WriteEndElement()
            Next
            .WriteEndElement()
            .WriteEndElement()
        End With
    End Sub


#Region "Convert Old to New licence file structure"
    ''' <summary>
    ''' Rewrites an old-layout DataSet, whose scalars are Param/Value rows in a Licence table, as a
    ''' new-layout file at licenseFilePath. Any exception, including one from a missing old
    ''' variable, is caught and stops the conversion before anything is written. The function
    ''' returns True on every path.
    ''' </summary>
    Public Shared Function ConvertLicense(ds As DataSet, licenseFilePath As String) As Boolean
        Try
            ' Without a Licence table, the DataSet is left alone and nothing is written.
            If ds.Tables.Contains("Licence") Then 'just to not fail
                'some initial to not fail from xml stuff
                Dim cpu_id As String = ArrayToString(GetCPUID(), ";")

                Dim DTLicence As DataTable = ds.Tables("Licence")

                Dim customer_guid As String = ""
                ' Each GetLicVarValue_old call needs its row to exist: one missing name throws, is
                ' caught below and stops the conversion. The results are strings converted
                ' implicitly, for example to Integer for seats.
                Dim cpuID As String = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.CPU_ID)
                Dim saltKey As String = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.SALT_KEY)
                Dim seats As Integer = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.SIMULTANEOUS_POLLS)
                Dim activatePollTimer As Boolean = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.ACTIVATE_POLL_TIMER)
                Dim pollTimer As Integer = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.POLL_TIMER)
                Dim autoprovURL As String = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.AUTOPROV_URL)
                Dim licenseDate As DateTime = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.LICENSE_DATE)

                Dim forceIsDemo As Boolean = False
                Dim enableBranding As Boolean = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.ENABLE_BRANDING)
                Dim enableXWCGEchos As Boolean = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.ENABLE_XWCG_ECHOS)
                Dim isSecondaryLicense As Boolean = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.IS_SECONDARY_LICENSE)
                Dim autoprov_admin_url As String = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.AUTOPROV_URL_MASTER)
                Dim autoprov_user_url As String = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.AUTOPROV_URL_SECONDARY)
                ' Keeps only one of the two URLs. A secondary licence keeps the master URL for its
                ' primary-server entry, and a primary licence keeps the secondary URL as its
                ' fallback URL.
                If isSecondaryLicense Then
                    autoprov_user_url = ""
                Else
                    autoprov_admin_url = ""
                End If

                Dim allowDisablePolling As Boolean = False
                Dim enableFallback As Boolean = True
                Dim Brands As New List(Of LicBrand)
                Dim primaryServers As New List(Of LicPrimaryServer)
                Dim [params] As New List(Of LicParam)
                Dim modules As New List(Of LicModule)
                Dim licensing As New LicLicensing
                Dim MasterLicenseOnlineCheck As New LicMasterLicenseOnlineCheck
                Dim dalmetro As New List(Of LicDalmetro)

                'read licence brand
                Brands.Clear()
                Dim xbrandID As Integer
                Dim xbrandName As String
                Dim xsetupDownloadURL As String
                If ds.Tables.Contains("Brands") Then
                    ' Reading these rows needs the enabled, brand_id, brand_name and
                    ' brand_template_url columns. A missing column throws and is caught below, so
                    ' nothing is saved.
                    For Each row As DataRow In ds.Tables("Brands").Rows
                        Brands.Add(New LicBrand(
                                   row.Item("enabled"),
                                   row.Item("brand_id"),
                                   row.Item("brand_name"),
                                   row.Item("brand_template_url")
                               ))
                    Next
                Else
                    xsetupDownloadURL = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.SETUP_DOWNLOAD_URL)
                    xbrandID = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.BRAND_ID)
                    xbrandName = GetLicVarValue_old(DTLicence, AutoprovConsts.Intern.LicVarsOld.BRAND_NAME)
                    Brands.Add(New LicBrand(True, xbrandID, xbrandName, xsetupDownloadURL))
                End If

                'read licence params
                If ds.Tables.Contains("Params") Then
                    For Each row As DataRow In ds.Tables("Params").Rows
                        [params].Add(New LicParam(
                                   row.Item("name"),
                                   row.Item("value")
                               ))
                    Next
                End If

                'read licence modules
                If ds.Tables.Contains("Modules") Then
                    For Each row As DataRow In ds.Tables("Modules").Rows
                        ' Only a contacts row is carried over. It is stored under the name
                        ' Contacts and enabled when its value is true or 1 in any letter case;
                        ' every other module name is dropped.
                        If row("name") > "" And row("value") > "" Then 'avoid for old file to read the ""
                            If CStr(row("name")).ToLower = "contacts" Then
                                modules.Add(New LicModule(
                                           "Contacts",
                                           CStr(row("value")).ToLower = "true" Or CStr(row("value")).ToLower = "1"
                                       ))
                            End If
                        End If
                    Next
                End If

                ' A secondary licence becomes a Fallback server with an empty serverGUID and one
                ' primary server pointing at the master URL. A primary licence gets a new
                ' NewGUID(32) serverGUID and no primary servers.
                Dim serverType As Enums.ServerType = IIf(isSecondaryLicense, Enums.ServerType.Fallback, Enums.ServerType.Primary)
                Dim serverGUID As String = IIf(serverType = Enums.ServerType.Primary, NewGUID(32), "")
                Dim enableServerName As String = "Server 0" 'firsport do not need a name
                ' enableServer is True exactly when a fallback URL survived above, so it is False
                ' for every secondary licence. In the SaveLicense call, enableServer fills
                ' enable_fallback, enableServerURL fills fallback_autoprov_url and cpu_id fills
                ' holder_cpu_id; customer_guid is written empty and forceIsDemo False.
                Dim enableServerURL As String = autoprov_user_url
                Dim enableServer As Boolean = enableServerURL > ""
                If serverType = Enums.ServerType.Fallback Then primaryServers.Add(New LicPrimaryServer(True, NewGUID(32), autoprov_admin_url, enableServerName))

                'read licence dalmetro
                If ds.Tables.Contains("dalmetro") Then
                    ' Reading these rows needs both the schemeGUID and description columns, and no
                    ' empty-GUID filtering is done here; ReadLicense drops empty-GUID rows when it
                    ' reads the converted file back.
                    For Each row As DataRow In ds.Tables("dalmetro").Rows
                        dalmetro.Add(New LicDalmetro(
                                   row.Item("schemeGUID"),
                                   row.Item("description")
                               ))
                    Next
                End If

                'save the data into the license
                SaveLicense(licenseFilePath, forceIsDemo, enableBranding, enableXWCGEchos, licenseDate, customer_guid, cpuID, cpu_id, saltKey, serverType, serverGUID, enableServer, seats, allowDisablePolling, activatePollTimer, pollTimer, autoprovURL, enableServerURL, enableFallback, MasterLicenseOnlineCheck, Brands, primaryServers, [params], modules, licensing, dalmetro)
            End If


        Catch ex As Exception
            Dim test As String = ex.Message
        End Try


        Return True
    End Function

    ''' <summary>
    ''' Old files store each value as a row with Param and Value columns. This returns the Value of
    ''' the first row whose Param equals the LicVarsOld member name; when no row matches, indexing
    ''' with (0) throws IndexOutOfRangeException.
    ''' </summary>
    Private Shared Function GetLicVarValue_old(dtLicence As DataTable, licVar As AutoprovConsts.Intern.LicVarsOld) As String
        Dim paramName As String = [Enum].GetName(GetType(AutoprovConsts.Intern.LicVarsOld), licVar)
        Return dtLicence.Select(String.Format("Param='{0}'", paramName))(0).Item("Value")
    End Function

    ''' <summary>
    ''' Reads row 0 only. A missing column leaves param untouched, which is how ReadLicense keeps
    ''' the caller's values for fields absent from older files.
    ''' </summary>
    Private Shared Sub SetValue(ByRef param As Object, DT As DataTable, licVar As AutoprovConsts.Intern.LicVars)
        Dim paramName As String = [Enum].GetName(GetType(AutoprovConsts.Intern.LicVars), licVar)
        If DT.Columns.Contains(paramName) Then
            param = DT.Rows(0)(paramName)
        End If
    End Sub
#End Region

#Region "Public Use"
    ''' <summary>
    ''' Returns the Value of the first param whose resolved Type matches, or an empty string when
    ''' none matches. Any later params with the same Type are ignored.
    ''' </summary>
    Public Shared Function GetParamValue(params As List(Of LicParam), paramType As Params.Parameter) As String
        Dim paramValue As String = ""
        For Each param As LicParam In params
            If param.Type = paramType Then
                paramValue = param.Value
                Exit For
            End If
        Next
        Return paramValue
    End Function
    ''' <summary>
    ''' Returns the Enabled flag of the first module whose Type matches, and False when none
    ''' matches, so a module absent from the licence counts as disabled. The enum aliases compare by
    ''' value.
    ''' </summary>
    Public Shared Function ModuleIsenabled(license As Lic, moduleType As XLicense.Enums.Modules) As Boolean
        Dim isEnabled As Boolean = False
        For Each module_ As LicModule In license.Modules
            If module_.Type = moduleType Then
                isEnabled = module_.Enabled
                Exit For
            End If
        Next
        Return isEnabled
    End Function
#End Region

End Class
