' Holds a set of settings as properties whose getters substitute a default when the stored value
' is Nothing, empty or zero. The constructor seeds the record counts from ConfigManager defaults,
' and the getters add a second fallback of 20. A nested Licensing.Filter class groups string
' criteria fields with paging fields.
Imports System.Web
Imports System.Web.HttpContext

Imports HelpersBrileVia.Enums
Imports HelpersBrileVia.Structures

Public Class Structures
    Public Class Licensing
        Public Class Filter
            Public SchemeGUID As String
            Public CustomerNumber As String
            Public InvoiceNumber As String
            Public LicenseKey As String
            Public PhoneID As String
            ''' <summary>
            ''' TestKey starts at -1 and PageIndex at 0, so a filter built with the page-size-only
            ''' constructor starts on the first page with its string criteria left as Nothing.
            ''' </summary>
            Public TestKey As Integer = -1
            Public PageIndex As Integer = 0
            Public PageSize As Integer
            Public Sub New(mPageSize As Integer)
                PageSize = mPageSize
            End Sub
            Public Sub New(mSchemeGUID As String, mCustomerNumber As String, mInvoiceNumber As String, mLicenseKey As String, mPhoneID As String, mTestKey As Integer, mPageIndex As Integer, mPageSize As Integer)
                SchemeGUID = mSchemeGUID
                CustomerNumber = mCustomerNumber
                InvoiceNumber = mInvoiceNumber
                LicenseKey = mLicenseKey
                PhoneID = mPhoneID
                TestKey = mTestKey
                PageIndex = mPageIndex
                PageSize = mPageSize
            End Sub
        End Class
    End Class
End Class

Public Class SessionVars

    Private _filterAccounts As Consts.Filter.Accounts
    Public Property filterAccounts() As Consts.Filter.Accounts
        Get
            ' Returns a new Accounts object when none is stored but does not keep it, so each read
            ' returns a fresh object until a value is assigned; IIf also evaluates both branches,
            ' so a new object is built on every read.
            filterAccounts = IIf(_filterAccounts Is Nothing, New Consts.Filter.Accounts, _filterAccounts)
        End Get
        Set(ByVal value As Consts.Filter.Accounts)
            ' Assigning Nothing stores an empty filter instead, so the backing field is non-null
            ' after any assignment.
            If value Is Nothing Then value = New Consts.Filter.Accounts
            _filterAccounts = value
        End Set
    End Property

    Private _filterContacts As Consts.Filter.Contacts
    Public Property filterContacts() As Consts.Filter.Contacts
        Get
            filterContacts = IIf(_filterContacts Is Nothing, New Consts.Filter.Contacts, _filterContacts)
        End Get
        Set(ByVal value As Consts.Filter.Contacts)
            If value Is Nothing Then value = New Consts.Filter.Contacts
            _filterContacts = value
        End Set
    End Property

    ''' <summary>
    ''' Holds 1033 until a value is assigned.
    ''' </summary>
    Private _language As Language = 1033
    Public Property Language() As Language
        Get
            Language = _language
        End Get
        Set(ByVal value As Language)
            _language = value
        End Set
    End Property

    Private pSys_recordsetCountSchemes As Integer
    Private pSys_recordsetCountGroups As Integer
    Private pSys_recordsetCountAccounts As Integer
    Private pSys_recordsetCountAgents As Integer
    Private pSys_recordsetCountLogs As Integer
    Private pSys_recordsetCountAllLogs As Integer
    Private pSys_pageTitle As String = Consts.ConfigManager.DEFAULT_PAGE_TITLE
    Private pSys_softwareFolderPath As String
    ''' <summary>
    ''' Seeds each page size from ConfigManager defaults; if a default is 0, the getters still
    ''' return 20.
    ''' </summary>
    Public Sub New()
        pSys_recordsetCountSchemes = [Consts].ConfigManager.DEFAULT_COUNT_SCHEMES
        pSys_recordsetCountGroups = [Consts].ConfigManager.DEFAULT_COUNT_GROUPS
        pSys_recordsetCountAccounts = [Consts].ConfigManager.DEFAULT_COUNT_ACCOUNTS
        pSys_recordsetCountAgents = [Consts].ConfigManager.DEFAULT_COUNT_AGENTS
        pSys_recordsetCountLogs = [Consts].ConfigManager.DEFAULT_COUNT_LOGS
        pSys_recordsetCountAllLogs = [Consts].ConfigManager.DEFAULT_COUNT_ALL_LOGS
        Me.Brands = False
    End Sub

    Private _agent As Agent
    Public Property agent() As Agent
        Get
            ' Unlike the filter properties, the lazily created Agent is stored, so later reads
            ' return the same object.
            If _agent Is Nothing Then _agent = New Agent
            agent = _agent
        End Get
        Set(ByVal value As Agent)
            _agent = value
        End Set
    End Property

    Public Property sys_recordsetCountSchemes() As Integer
        Get
            ' A stored 0 reads back as 20, e.g. setting 0 and reading returns 20, while setting 50
            ' returns 50; the other count properties below follow the same rule.
            sys_recordsetCountSchemes = IIf(pSys_recordsetCountSchemes = 0, 20, pSys_recordsetCountSchemes)
        End Get
        Set(ByVal value As Integer)
            pSys_recordsetCountSchemes = value
        End Set
    End Property
    Public Property sys_recordsetCountGroups() As Integer
        Get
            sys_recordsetCountGroups = IIf(pSys_recordsetCountGroups = 0, 20, pSys_recordsetCountGroups)
        End Get
        Set(ByVal value As Integer)
            pSys_recordsetCountGroups = value
        End Set
    End Property
    Public Property sys_recordsetCountAccounts() As Integer
        Get
            sys_recordsetCountAccounts = IIf(pSys_recordsetCountAccounts = 0, 20, pSys_recordsetCountAccounts)
        End Get
        Set(ByVal value As Integer)
            pSys_recordsetCountAccounts = value
        End Set
    End Property
    Public Property sys_recordsetCountAgents() As Integer
        Get
            sys_recordsetCountAgents = IIf(pSys_recordsetCountAgents = 0, 20, pSys_recordsetCountAgents)
        End Get
        Set(ByVal value As Integer)
            pSys_recordsetCountAgents = value
        End Set
    End Property
    Public Property sys_recordsetCountLogs() As Integer
        Get
            sys_recordsetCountLogs = IIf(pSys_recordsetCountLogs = 0, 20, pSys_recordsetCountLogs)
        End Get
        Set(ByVal value As Integer)
            pSys_recordsetCountLogs = value
        End Set
    End Property
    Public Property sys_recordsetCountAllLogs() As Integer
        Get
            sys_recordsetCountAllLogs = IIf(pSys_recordsetCountAllLogs = 0, 20, pSys_recordsetCountAllLogs)
        End Get
        Set(ByVal value As Integer)
            pSys_recordsetCountAllLogs = value
        End Set
    End Property

    Public Property sys_pageTitle() As String
        Get
            ' Falls back to a fixed title when the stored title is empty.
            sys_pageTitle = IIf(pSys_pageTitle = "", "Ninja Autoprovisioning Editor", pSys_pageTitle)
        End Get
        Set(ByVal value As String)
            pSys_pageTitle = value
        End Set
    End Property

    Public Property sys_softwareFolderPath() As String
        Get
            ' The field starts as Nothing, which VB compares equal to "", so the INI AppDataFolder
            ' is returned until a path is assigned; IIf evaluates that folder lookup on every
            ' read.
            sys_softwareFolderPath = IIf(pSys_softwareFolderPath = "", HelpersAutoprov.INI.AppDataFolder, pSys_softwareFolderPath)
        End Get
        Set(ByVal value As String)
            pSys_softwareFolderPath = value
        End Set
    End Property

    Private pBrands As Boolean
    Public Property Brands() As Boolean
        Get
            Brands = pBrands
        End Get
        Set(ByVal value As Boolean)
            pBrands = value
        End Set
    End Property
End Class
