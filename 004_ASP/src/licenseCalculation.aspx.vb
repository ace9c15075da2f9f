' Builds monthly license billing PDFs for a chosen customer and profile, and lets the user
' download them. A click on btn_get walks every month from the first history entry up to the last
' completed month. A month that already has a stored hardcopy is reused; otherwise
' CalculateThisMonth carries last month's rows forward, applies pending updates and cancellations
' and adds this month's history, and HardcopySave renders and stores the PDF. Months must run in
' ascending order, because each month reads the rows the previous month left in the calculation
' table. Each download link points back to this page with a pdf query value, and Page_Init answers
' it by streaming the stored bytes.
Imports System.ComponentModel
Imports System.Data
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports HelpersSoldeTia.Enums
Imports HelpersSoldeTia.Enums.ServiceRequestType
Imports HelpersBrileVia


Partial Class editor_licensing_licenseCalculation
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '------------------------------------------------------------------------------------------------------------------------'
#Region "INIT PAGE"
    '------------------------------------------------------------------------------------------------------------------------'
    Protected vars As SessionVars
    ''' <summary>
    ''' Makes _initPage run only once per request. The combo box Init handlers also call it, and
    ''' their Init events can fire before Page_Init, so whichever caller runs first sets this flag.
    ''' </summary>
    Private _pageInitialized As Boolean = False

    ''' <summary>
    ''' The Ajax manager and loading panels live on the master page. They are looked up in _initPage
    ''' and again in LoadAjax.
    ''' </summary>
    Private _rAjaxManager As RadAjaxManager
    Private _rAjaxLoadPanel As RadAjaxLoadingPanel
    Private _rAjaxLoadPanelSmall As RadAjaxLoadingPanel

    ''' <summary>
    ''' Both flags need the licensing feature of the license to be enabled as well as the matching
    ''' right of the agent.
    ''' </summary>
    Private _rightShow As Boolean = False
    Private _rightEdit As Boolean = False
    ''' <summary>
    ''' Read from application state, so all sessions share the same license object.
    ''' </summary>
    Private _license As HelpersAutoprov.XLicense.Lic

    Private _IsWwwMyProvisioningSuperAdmin As Boolean = False


    ''' <summary>
    ''' Physical table names, resolved through HelpersAutoprov.DB.GetTableName by the shared
    ''' initializers before the class is first used.
    ''' </summary>
    Private Class DBTables

        ''' <summary>
        ''' Source of the customer combo box: GUID becomes the item value and Company the item text.
        ''' </summary>
        Friend Shared requestCustomers As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_customers)
        ''' <summary>
        ''' Request history. Its earliest CreatedDate for a customer and profile decides where the
        ''' month loop starts, and its rows for one month drive new orders, cancellations and
        ''' upgrades.
        ''' </summary>
        Friend Shared requestHistory As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_history)
        ''' <summary>
        ''' Holds the billed lines. A line is moved forward month by month by UpdateCalculation
        ''' rather than copied, so one row follows a license key over time.
        ''' </summary>
        Friend Shared requestCalculation As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation)
        ''' <summary>
        ''' One stored PDF per customer, profile and month. If a row exists here, that month is
        ''' treated as already calculated.
        ''' </summary>
        Friend Shared requestCalculationHardcopy As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_hardcopy)
        ''' <summary>
        ''' Pending quantity changes, dated to the month in which they take effect.
        ''' </summary>
        Friend Shared requestCalculationUpdates As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_updates)
        ''' <summary>
        ''' Pending cancellations, dated to the month in which the line is dropped.
        ''' </summary>
        Friend Shared requestCalculationCancellations As String = HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_cancellations)

    End Class


    ''' <summary>
    ''' Shared setup for the page and the combo box Init handlers. It loads the session vars, works
    ''' out the rights, registers the script and styles, and finds the Ajax controls on the master
    ''' page. Later calls return at once.
    ''' </summary>
    Private Sub _initPage()

        If (_pageInitialized) Then Return
        _pageInitialized = True


        ' The session object must exist and carry a non-empty agent GUID; otherwise the browser is
        ' redirected to the error page.
        vars = CType(Session("SessionVariables"), SessionVars)

        If vars Is Nothing OrElse vars.agent.GUID = "" Then
            Response.Redirect("../../editor/builder/error.aspx")
        End If

        _license = CType(Application("Application_License"), HelpersAutoprov.XLicense.Lic)

        With vars.agent
            ' And is evaluated without short-circuit, so HasRight is still called when licensing
            ' is off, but the flag ends up False in that case.
            _rightShow = _license.Licensing.Enabled And PageRights.HasRight(vars.agent, Consts.Rights.LicenseCalculation_Show)
            _rightEdit = _license.Licensing.Enabled And PageRights.HasRight(vars.agent, Consts.Rights.LicenseCalculation_Edit)
            PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")

            _IsWwwMyProvisioningSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, .AgentType)

        End With

        ' Script and styles are registered during initialization, before any postback event
        ' handler runs.
        LoadJS()
        LoadCSS()

        _rAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
        _rAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
        _rAjaxLoadPanelSmall = CType(Master.FindControl("rAjaxLoadPanelSmall"), RadAjaxLoadingPanel)


    End Sub


#End Region
    'EVENT: PAGE INIT
    '------------------------------------------------------------------------------------------------------------------------'
#Region "EVENT: PAGE INIT"
    '------------------------------------------------------------------------------------------------------------------------'


    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        ' Runs before the pdf branch, so the session and rights checks also apply to download
        ' requests.
        _initPage()

        ' A pdf value marks a download request built by Rendering.DrawPDFtIcon. A missing value
        ' compares as empty, so the page then renders normally.
        Dim strHardcopyGUID As String = Request.QueryString("pdf")

        If strHardcopyGUID > "" Then

            ' Fetches the stored bytes for that hardcopy GUID; y, m, cus and sch only shape the
            ' file name.
            Dim pdfData() As Byte = CType(SQL2.SELECT_SCALAR_FROM_TABLE(DBTables.requestCalculationHardcopy, "PDF", "GUID='" & SqlText(strHardcopyGUID) & "'", GetType(Byte)), Byte())
            Dim fileName As String
            Dim strYear As String = Request.QueryString("y")
            Dim strMonth As String = Request.QueryString("m")
            Dim strCustomerDesc As String = Request.QueryString("cus")
            Dim strSchemeDesc As String = Request.QueryString("sch")
            ' The parts come straight from the link, so month 3 appears as 3 rather than 03, and a
            ' slash in a company name is replaced by an asterisk.
            fileName = RemoveInvalidFileNameChars(String.Format("calculation_{0}_{1}_{2}_{3}.pdf", strYear, strMonth, strCustomerDesc, strSchemeDesc))
            ' Sends the PDF as the response; the Return below then skips LoadObjects for this
            ' request.
            HTTP.ResponseBYTE(pdfData, fileName, HTTP.ResponseType.PDF, False, True)
            Return
        End If

        LoadObjects()


    End Sub

    ''' <summary>
    ''' The Ajax wiring is added at LoadComplete, after the postback event handlers have run.
    ''' </summary>
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete

        LoadAjax()

    End Sub

    ''' <summary>
    ''' Replaces every character that IO.Path reports as invalid in a file name with an asterisk,
    ''' e.g. "A/B" becomes "A*B".
    ''' </summary>
    Private Function RemoveInvalidFileNameChars(ByVal fileName As String) As String
        For Each c As Char In IO.Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(c, "*")
        Next
        Return fileName
    End Function

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal by doubling backslashes and then single
    ''' quotes, e.g. O'Neil becomes O''Neil. Nothing is passed through unchanged.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Tells the Ajax manager which controls each trigger refreshes and which loading panel to
    ''' show. Without these settings the combo postback and the button click would run as full
    ''' postbacks.
    ''' </summary>
    Private Sub LoadAjax()

        _rAjaxManager = CType(Master.FindControl("rAjaxManager"), RadAjaxManager)
        _rAjaxLoadPanel = CType(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
        _rAjaxLoadPanelSmall = CType(Master.FindControl("rAjaxLoadPanelSmall"), RadAjaxLoadingPanel)

        'Select Customer/Scheme, reload list
        _rAjaxManager.AjaxSettings.AddAjaxSetting(Me.cmb_customers, Me.cmb_schemes, _rAjaxLoadPanelSmall)
        ' Changing the customer also refreshes btn_get, with no loading panel.
        _rAjaxManager.AjaxSettings.AddAjaxSetting(Me.cmb_customers, Me.btn_get, Nothing)
        ' The button refreshes div_results under the large loading panel.
        _rAjaxManager.AjaxSettings.AddAjaxSetting(Me.btn_get, Me.div_results, _rAjaxLoadPanel)

    End Sub

    ''' <summary>
    ''' Runs on every normal request but not on downloads. It sets the width and alignment of the
    ''' unit price box and a default price formatted to three decimals.
    ''' </summary>
    Private Sub LoadObjects()

        Me.tbox_unitPrice.Columns = 6
        Me.tbox_unitPrice.Style.Add("text-align", "right")
        Me.tbox_unitPrice.Text = Formatting.FormatDouble(2.369, 3)

    End Sub

    ''' <summary>
    ''' Registers the client function checkInputs. It shows a message and returns false while either
    ''' combo box is empty; otherwise it disables btn_get and returns true.
    ''' </summary>
    Private Sub LoadJS()

        Dim sb As New Text.StringBuilder
        Dim cr As String = Environment.NewLine

        sb.Append(cr & "function checkInputs() {")
        ' Doubled braces in AppendFormat produce a literal brace. $find locates the client object
        ' of the combo box by its ClientID.
        sb.AppendFormat(cr & "  if ($find('{0}').get_value() == '') {{;", Me.cmb_customers.ClientID)
        sb.Append(cr & "            showInfobox('Select a customer for calculation!', 1, 5000);")
        sb.Append(cr & "            return false;")
        sb.Append(cr & "        }")
        sb.AppendFormat(cr & "  if ($find('{0}').get_value() == '') {{;", Me.cmb_schemes.ClientID)
        sb.Append(cr & "            showInfobox('Select a profile for calculation!', 1, 5000);")
        sb.Append(cr & "            return false;")
        sb.Append(cr & "        }")
        ' Disabling the button after the check passes keeps it from being clicked again on the
        ' client.
        sb.AppendFormat(cr & "  $('#{0}').prop('disabled', true);", Me.btn_get.ClientID)
        sb.Append(cr & "        return true;")
        sb.Append(cr & "}")


        Scripts.RegisterBlockHeader(sb.ToString, "")

    End Sub

    ''' <summary>
    ''' Styles for the page itself; the PDF content uses Rendering.WriteCSS instead.
    ''' </summary>
    Private Sub LoadCSS()


        Dim sb As New Text.StringBuilder

        sb.Append(".tbl_header {border-collapse:collapse;}")
        sb.Append(".tbl_header td {white-space:nowrap; padding-right:16px;}")

        sb.Append(".tbl_PdfResults {margin-top:24px; border-collapse:collapse; font: bold 12px tahoma}")
        ' DrawPDFtIcon draws each month link as a bordered box of this class.
        sb.Append(".div_month { border:solid 1px gray; width:64px; padding:8px; margin:4px; }")
        sb.Append(".div_month:hover { background:silver; }")

        Styles.RegisterStyleBlock(sb, "css_editor_licensing_calculation")

    End Sub

#End Region
    'EVENT: CMB_CUSTOMERS_INIT, CMB_SCHEMES_INIT
    '------------------------------------------------------------------------------------------------------------------------'
#Region "EVENT: CMB_CUSTOMERS_INIT, CMB_SCHEMES_INIT"
    '------------------------------------------------------------------------------------------------------------------------'

    Protected Sub cmb_customers_Init(sender As Object, e As EventArgs) Handles cmb_customers.Init

        ' The Init event of this control can come before Page_Init, so setup is triggered here
        ' too.
        _initPage()
        ' All customer rows are bound again on every Init.
        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCustomers, "", 0)

        With cmb_customers
            .Width = Unit.Pixel(220)
            .DataSource = dt
            .DataValueField = "GUID"
            .DataTextField = "Company"
            .DataBind()
            ' The blank first item has an empty value, which both checkInputs and DoCalculation
            ' treat as "no customer selected".
            .Items.Insert(0, New Telerik.Web.UI.RadComboBoxItem)
            ' AutoPostBack raises SelectedIndexChanged on the server as soon as a customer is
            ' picked.
            .AutoPostBack = True
        End With


    End Sub

    ''' <summary>
    ''' Refills the profile box with each distinct SchemeGUID found in history for the chosen
    ''' customer; each item uses the GUID as both text and value.
    ''' </summary>
    Protected Sub cmb_customers_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles cmb_customers.SelectedIndexChanged

        Dim sb As New Text.StringBuilder

        sb.AppendFormat("SELECT DISTINCT(SchemeGUID) FROM {0} WHERE CustomerGUID='{1}'", DBTables.requestHistory, SqlText(Me.cmb_customers.SelectedItem.Value))
        Dim schemesAL As ArrayList
        schemesAL = SQL2.GetArrayList(sb)

        ' Cleared first so that profiles of a previously chosen customer do not remain.
        Me.cmb_schemes.Items.Clear()

        For Each _scheme As String In schemesAL

            Me.cmb_schemes.Items.Add(New RadComboBoxItem(_scheme, _scheme))

        Next

        ' The blank item goes in at index 0 after filling, so no profile is preselected. A
        ' customer with no history gets only this item.
        Me.cmb_schemes.Items.Insert(0, New RadComboBoxItem)

    End Sub


    ''' <summary>
    ''' Only sets the width and the blank item; the profile list is filled when a customer is
    ''' selected.
    ''' </summary>
    Protected Sub cmb_schemes_Init(sender As Object, e As EventArgs) Handles cmb_schemes.Init

        _initPage()

        With cmb_schemes
            .Width = Unit.Pixel(280)
            .Items.Insert(0, New Telerik.Web.UI.RadComboBoxItem)
        End With

    End Sub

#End Region
    'EVENT: BTN_GET_CLICK
    '------------------------------------------------------------------------------------------------------------------------'
#Region "EVENT: BTN_GET_CLICK"
    '------------------------------------------------------------------------------------------------------------------------'

    Protected Sub btn_get_Click(sender As Object, e As EventArgs) Handles btn_get.Click
        ' Application.Lock makes calculations started from this button, in any session, run one
        ' after another rather than interleave their database reads and writes. Finally releases
        ' the lock even when the calculation throws.
        Try

            Application.Lock()

            DoCalculation()

        Catch ex As Exception
            Throw New Exception(ex.Message, ex.InnerException)
        Finally
            Application.UnLock()
        End Try
    End Sub

    ''' <summary>
    ''' Works out the span of months to cover. For each month it either reuses the stored hardcopy
    ''' or computes and stores a new one, then adds a download icon.
    ''' </summary>
    Private Sub DoCalculation()

        Dim strWhere, strCols As String

        ' Reads the raw posted text through the UniqueID of the control and converts it with
        ' Common.StringToDouble.
        Dim unitPrice As Double = Common.StringToDouble(Request.Form(Me.tbox_unitPrice.UniqueID))
        Dim customerGUID As String = Me.cmb_customers.SelectedItem.Value
        Dim schemeGUID As String = Me.cmb_schemes.SelectedItem.Value

        ' Server-side repeat of the checkInputs test, for posts that do not go through the script.
        If customerGUID = "" Then
            InfoBox.ShowInfobox("Select a customer first!", InfoBox.InfoBoxType.information, 5)
            Return
        End If
        If schemeGUID = "" Then
            InfoBox.ShowInfobox("Select a profile first!", InfoBox.InfoBoxType.information, 5)
            Return
        End If

        Dim calculationDate As Date

        ' Earliest history entry for the pair: ORDER BY CreatedDate ASC LIMIT 1 yields the first
        ' request date, whose month is the first month to calculate.
        strWhere = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' ORDER BY CreatedDate ASC LIMIT 1", SqlText(customerGUID), SqlText(schemeGUID))
        calculationDate = CType(SQL2.SELECT_SCALAR_FROM_TABLE(DBTables.requestHistory, "CreatedDate", strWhere, GetType(Date)), Date)

        Dim endThisMonth As Date
        ' endThisMonth is one second before the first day of the current month, that is, the last
        ' moment of last month, so the current month is never included. E.g. if today is in month
        ' 5, month 4 is the final month.
        Dim thisMonth As New Date(Today.Year, Today.Month, 1)
        endThisMonth = thisMonth.AddSeconds(-1)

        Dim customerItem As Telerik.Web.UI.RadComboBoxItem
        Dim schemeItem As Telerik.Web.UI.RadComboBoxItem
        customerItem = Me.cmb_customers.SelectedItem
        schemeItem = Me.cmb_schemes.SelectedItem


        ' A year of 1899 is treated as the no-row result of the scalar query, meaning there is no
        ' history for this pair.
        If calculationDate.Year = 1899 Then
            'No history found
            InfoBox.ShowInfobox("No data found for this customer/profile combination!", InfoBox.InfoBoxType.information, 5)
            Return

        End If

        Dim customerCalculationHardcopy As New List(Of Objects.objLicenseRequestCalculationHardcopy)
        Dim drCustomerCalculationHardcopy As DataRow
        Dim dtCustomerCalculationHardcopy As DataTable

        ' Same pair filter without ordering. Only GUID, month and PDF length are fetched, not the
        ' PDF bytes.
        strWhere = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}'", SqlText(customerGUID), SqlText(schemeGUID))
        strCols = "GUID, CalculationMonth, LENGTH(PDF) AS DataLength"

        'Retrieve data of already calculated months
        dtCustomerCalculationHardcopy = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationHardcopy, strCols, "", SQL2.OrderBY.None, strWhere, 0)

        ' DataLength is read as a string and turned into an Integer by the constructor.
        For Each drCustomerCalculationHardcopy In dtCustomerCalculationHardcopy.Rows
            customerCalculationHardcopy.Add(New Objects.objLicenseRequestCalculationHardcopy( _
                                                CType(drCustomerCalculationHardcopy("GUID"), String), _
                                                CType(drCustomerCalculationHardcopy("CalculationMonth"), Date), _
                                                CType(drCustomerCalculationHardcopy("DataLength"), String)))
        Next



        'Loop years
        For yy As Integer = calculationDate.Year To endThisMonth.Year

            ' The first year starts at the first history month, the last year stops at the month
            ' of endThisMonth, and years in between cover 1 to 12. E.g. history from month 11 of
            ' year Y with endThisMonth in month 1 of Y+2: Y gives 11-12, Y+1 gives 1-12, Y+2 gives
            ' 1. If history starts in the current month, no month runs.
            Dim monthStart As Integer = CType(IIf(yy = calculationDate.Year, calculationDate.Month, 1), Integer)
            Dim monthEND As Integer = CType(IIf(yy = endThisMonth.Year, endThisMonth.Month, 12), Integer)

            'Loop months
            For mm As Integer = monthStart To monthEND


                'New results
                Dim hardCopyGUID As String = ""
                Dim hardcopyItem As Objects.objLicenseRequestCalculationHardcopy

                Dim calculationMonth As Date
                calculationMonth = New Date(yy, mm, 1)

                ' A month with a stored hardcopy is never recalculated, so its calculation rows
                ' are not moved again. Ascending order matters because each new month reads the
                ' rows the previous month moved into place.
                hardcopyItem = customerCalculationHardcopy.Find(Function(x) x.Year = yy And x.Month = mm)
                'If the hardcopy is not calculated yet, calculate it!
                If hardcopyItem Is Nothing Then

                    Dim HistoryCalculation As New List(Of Objects.objLicenseRequestCalculation)

                    ' CalculateThisMonth both writes to the calculation tables and returns the
                    ' lines for the PDF.
                    HistoryCalculation = CalculateThisMonth(customerGUID, schemeGUID, calculationMonth, unitPrice)
                    'Order by [InvoiceNumber] ASC
                    HistoryCalculation.Sort(Function(x, y) x.InvoiceNumber.CompareTo(y.InvoiceNumber))
                    ' HardcopySave fills hardCopyGUID through ByRef, so the icon drawn below links
                    ' to the newly stored row.
                    Queries.HardcopySave(hardCopyGUID, customerGUID, schemeGUID, calculationMonth, HistoryCalculation, customerItem, schemeItem)
                    'Load the newly created HardcopyGUID
                Else
                    'Load the hardcopy GUID from the database
                    hardCopyGUID = hardcopyItem.GUID
                End If

                ' The link carries the customer text and the profile value, which is the scheme
                ' GUID, also used as its text.
                Rendering.DrawPDFtIcon(Me.tbl_pdfResults, hardCopyGUID, yy, mm, Me.cmb_customers.SelectedItem.Text, Me.cmb_schemes.SelectedItem.Value)

            Next

        Next


    End Sub


    ''' <summary>
    ''' Builds the billing lines for one month and updates the stored calculation state. Rows
    ''' carried from the previous month are first dropped, given a new quantity or moved forward.
    ''' This month's history then adds new orders, records future cancellations and updates, and
    ''' adds upgrade difference lines. The returned list feeds the PDF. It differs from what is
    ''' stored, because the difference lines are only returned.
    ''' </summary>
    Private Function CalculateThisMonth(ByVal customerGUID As String, _
                                        ByVal schemeGUID As String, _
                                        ByVal thisMonth As Date, _
                                        ByVal unitPrice As Double) As List(Of Objects.objLicenseRequestCalculation)

        Dim thisMonthCalculation As New List(Of Objects.objLicenseRequestCalculation)

        Dim lastMonthCalculations As New List(Of Objects.objLicenseRequestCalculation)
        Dim calculationUpdates As New List(Of Objects.objLicenseRequestCalculationUpdates)
        Dim calculationCancellations As New List(Of Objects.objLicenseRequestCalculationCancellations)

        Dim thisMonthHistory As New List(Of Objects.objLicenseRequestHistory)

        ' GetData first deletes expired pending changes, then fills the four lists passed ByRef.
        GetData(customerGUID, schemeGUID, thisMonth, unitPrice, lastMonthCalculations, calculationUpdates, calculationCancellations, thisMonthHistory)

        'Shift last months calculation to this month
        For Each item As Objects.objLicenseRequestCalculation In lastMonthCalculations

            ' A cancellation or update matches a line only when invoice number, customer number
            ' and license key all agree.
            Dim findCancellation As Objects.objLicenseRequestCalculationCancellations = calculationCancellations.Find(Function(x) x.InvoiceNumber = item.InvoiceNumber And x.CustomerNumber = item.CustomerNumber And x.LicenseKey = item.LicenseKey)
            Dim findUpdate As Objects.objLicenseRequestCalculationUpdates = calculationUpdates.Find(Function(x) x.InvoiceNumber = item.InvoiceNumber And x.CustomerNumber = item.CustomerNumber And x.LicenseKey = item.LicenseKey)
            Dim GUID As String = item.GUID
            Dim invoiceNumber As String = item.InvoiceNumber
            Dim customerNumber As String = item.CustomerNumber
            Dim licenseKey As String = item.LicenseKey
            Dim quantity As Integer = item.Quantity
            ' Carried lines are always billed as 30 days, the same divisor WriteCalculation uses,
            ' so a carried line costs quantity times unit price, e.g. 3 x 30 x 2.5 / 30 = 7.5.
            Dim calculationDays As Integer = 30

            'When there is a cancellation: remove the line
            If findCancellation IsNot Nothing Then
                ' The row is deleted and nothing is added to this month's list, so the line stops
                ' being billed from this month on.
                Queries.RemoveCalculation(GUID)

                'When there is an update: update the quantity, add new last month calculation line
            ElseIf findUpdate IsNot Nothing Then
                ' The same row is rewritten with the new quantity, the unit price entered now and
                ' this month, which moves it forward instead of copying it.
                Queries.UpdateCalculation(GUID, unitPrice, findUpdate.Quantity, calculationDays, thisMonth)
                thisMonthCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber, customerNumber, licenseKey, unitPrice, findUpdate.Quantity, calculationDays, thisMonth))

                'Just update the calculation month for this thismonth calculation
            Else
                ' Unchanged lines are moved forward too, repriced at the unit price entered for
                ' this run.
                Queries.UpdateCalculation(GUID, unitPrice, quantity, calculationDays, thisMonth)
                thisMonthCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber, customerNumber, licenseKey, unitPrice, quantity, calculationDays, thisMonth))
            End If

        Next

        'Create new calculations
        For Each historyItem As Objects.objLicenseRequestHistory In thisMonthHistory

            Dim invoiceNumber As String = historyItem.InvoiceNumber
            Dim customerNumber As String = historyItem.CustomerNumber
            Dim licenseKey As String = historyItem.LicenseKey
            Dim findCancellation As Objects.objLicenseRequestCalculationCancellations = calculationCancellations.Find(Function(x) x.InvoiceNumber = invoiceNumber And x.CustomerNumber = customerNumber And x.LicenseKey = licenseKey)
            Dim findUpdate As Objects.objLicenseRequestCalculationUpdates = calculationUpdates.Find(Function(x) x.InvoiceNumber = invoiceNumber And x.CustomerNumber = customerNumber And x.LicenseKey = licenseKey)
            Dim quantity As String = historyItem.Quantity

            If historyItem.RequestType = ServiceRequestType.NewOrder Then
                ' Days from the creation day to the end of the month, inclusive. Created on day 20
                ' of a 30-day month gives 30 - 20 + 1 = 11, so 4 licenses at 2.0 cost 4 x 11 x 2.0
                ' / 30 = 2.933.
                Dim calculationDays As Integer = (Date.DaysInMonth(historyItem.CreatedDate.Year, historyItem.CreatedDate.Month) - historyItem.CreatedDate.Day) + 1
                ' Stored as a new row dated this month; the next month's run picks it up as a
                ' carried line.
                Queries.SaveCalculation(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, unitPrice, quantity, calculationDays, thisMonth)
                thisMonthCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber, customerNumber, licenseKey, unitPrice, quantity, calculationDays, thisMonth))

            ElseIf historyItem.RequestType = ServiceRequestType.Cancellation Then
                ' The cancellation is dated two months ahead, so the line is still carried next
                ' month and removed when month +2 is calculated. E.g. cancelled in month 3: still
                ' billed in month 4, dropped in month 5.
                Queries.SaveCalculationCancellation(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, thisMonth.AddMonths(2))

                'Change in quantity.
            ElseIf historyItem.RequestType = ServiceRequestType.Upgrade Then

                'Find the last months calculation, to see what is the difference between the last calculation and the new amount being set.
                'A key ordered this month has no last months row yet: compare with the quantity already billed this month.
                Dim findLastMonth As Objects.objLicenseRequestCalculation = lastMonthCalculations.Find(Function(x) x.InvoiceNumber = invoiceNumber And x.CustomerNumber = customerNumber And x.LicenseKey = licenseKey)
                ' The fallback search only sees lines already added to thisMonthCalculation. A new
                ' order must therefore come earlier than its upgrade, which the ascending
                ' CreatedDate order from GetData provides.
                If findLastMonth Is Nothing Then findLastMonth = thisMonthCalculation.Find(Function(x) x.InvoiceNumber = invoiceNumber And x.CustomerNumber = customerNumber And x.LicenseKey = licenseKey)

                'Downgrade
                If quantity < findLastMonth.Quantity Then
                    'Save a calculation update without any more calculation
                    Queries.SaveCalculationUpdate(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, historyItem.Quantity, thisMonth.AddMonths(2))
                Else
                    'Upgrade
                    Queries.SaveCalculationUpdate(customerGUID, schemeGUID, invoiceNumber, customerNumber, licenseKey, historyItem.Quantity, thisMonth.AddMonths(1))
                    'Add a calculation for the difference of the upgrede for the rest of this month
                    Dim calculationDays As Integer = (Date.DaysInMonth(historyItem.CreatedDate.Year, historyItem.CreatedDate.Month) - historyItem.CreatedDate.Day) + 1
                    ' Only the increase is billed for the remaining days, e.g. 4 raised to 6 on
                    ' day 21 of a 30-day month gives 2 x 10 x price / 30.
                    quantity -= findLastMonth.Quantity
                    ' Asterisks mark the difference line in the PDF. The line is only returned,
                    ' not saved. The full new quantity reaches the stored row through the update
                    ' dated month +1, while a lower quantity waits until month +2.
                    thisMonthCalculation.Add(New Objects.objLicenseRequestCalculation("", invoiceNumber & "*", customerNumber & "*", licenseKey & "*", unitPrice, quantity, calculationDays, thisMonth))
                End If
            End If


        Next

        ' Carried lines come first, then history lines; DoCalculation sorts them by invoice number
        ' afterwards.
        Return thisMonthCalculation

    End Function

    ''' <summary>
    ''' Fills the caller's lists for one month: last month's stored lines, the updates and
    ''' cancellations dated to this month, and this month's history in CreatedDate order.
    ''' </summary>
    Private Sub GetData(ByVal customerGUID As String, _
                        ByVal schemeGUID As String, _
                        ByVal thisMonth As Date, _
                        ByVal unitPrice As Double, _
                        ByRef lastMonthCalculations As List(Of Objects.objLicenseRequestCalculation), _
                        ByRef calculationUpdates As List(Of Objects.objLicenseRequestCalculationUpdates), _
                        ByRef calculationCancellations As List(Of Objects.objLicenseRequestCalculationCancellations), _
                        ByRef thisMonthHistory As List(Of Objects.objLicenseRequestHistory))

        ' Deletes updates and cancellations dated before this month; the loads below read only
        ' rows dated exactly this month.
        Queries.RemoveCalculationUpdatesAndCancellations(customerGUID, schemeGUID, thisMonth)

        Dim strWhere As String
        Dim drHistory, drCalculation As DataRow
        Dim sb As Text.StringBuilder


        ' Last month's lines are those whose CalculationMonth is the first day of last month, as
        ' written by SaveCalculation or UpdateCalculation.
        strWhere = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'", SqlText(customerGUID), SqlText(schemeGUID), Common.MySqlDate(thisMonth.AddMonths(-1), False))
        'Retrieve last months calculations
        Dim dtCalculation As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculation, strWhere, 0)

        ' Same filter, but at this month, reused for both pending tables.
        strWhere = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'", SqlText(customerGUID), SqlText(schemeGUID), Common.MySqlDate(thisMonth, False))
        'Retrieve calculation updates made from a history change
        Dim dtCalculationUpdates As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationUpdates, strWhere, 0)
        'Retrieve cancellations made from a history change
        Dim dtCalculationCancellations As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestCalculationCancellations, strWhere, 0)


        'Add last months calculations to the list
        For Each drCalculation In dtCalculation.Rows
            ' Only these rows carry a GUID, which CalculateThisMonth needs in order to update or
            ' delete them.
            lastMonthCalculations.Add(New Objects.objLicenseRequestCalculation( _
                                                   drCalculation("GUID"), _
                                                   drCalculation("InvoiceNumber"), _
                                                   drCalculation("CustomerNumber"), _
                                                   drCalculation("LicenseKey"), _
                                                   CType(drCalculation("UnitPrice"), Double), _
                                                   CType(drCalculation("Quantity"), Integer), _
                                                   CType(drCalculation("CalculationDays"), Integer), _
                                                   CType(drCalculation("CalculationMonth"), Date)))
        Next
        For Each drCalculation In dtCalculationUpdates.Rows
            calculationUpdates.Add(New Objects.objLicenseRequestCalculationUpdates( _
                                                    drCalculation("InvoiceNumber"), _
                                                    drCalculation("CustomerNumber"), _
                                                    drCalculation("LicenseKey"), _
                                                    CType(drCalculation("Quantity"), Integer), _
                                                    CType(drCalculation("CalculationMonth"), Date)))
        Next
        For Each drCalculation In dtCalculationCancellations.Rows
            calculationCancellations.Add(New Objects.objLicenseRequestCalculationCancellations( _
                                                         drCalculation("InvoiceNumber"), _
                                                         drCalculation("CustomerNumber"), _
                                                         drCalculation("LicenseKey"), _
                                                         CType(drCalculation("CalculationMonth"), Date)))
        Next

        'Retrieve the history data
        sb = New Text.StringBuilder
        sb.AppendFormat("CustomerGUID='{0}'", SqlText(customerGUID))
        sb.AppendFormat(" AND SchemeGUID='{0}'", SqlText(schemeGUID))
        ' Covers the whole month to the last second: from the first day at 00:00:00 to one second
        ' before the first day of the next month.
        sb.AppendFormat(" AND CreatedDate BETWEEN '{0}' AND '{1}'", Common.MySqlDate(thisMonth, True), Common.MySqlDate(thisMonth.AddMonths(1).AddSeconds(-1), True))

        ' Ascending CreatedDate keeps a new order ahead of a later upgrade of the same key.
        Dim dtHistory As DataTable = SQL2.SELECT_FROM_TABLE(DBTables.requestHistory, "*", "CreatedDate", SQL2.OrderBY.ASC, sb.ToString, 0)


        For Each drHistory In dtHistory.Rows
            ' RequestType arrives as an Integer and is cast to ServiceRequestType in the
            ' constructor.
            thisMonthHistory.Add(New Objects.objLicenseRequestHistory( _
                                                    drHistory("InvoiceNumber"), _
                                                    drHistory("CustomerNumber"), _
                                                    drHistory("LicenseKey"), _
                                                    CType(drHistory("CreatedDate"), Date), _
                                                    CType(drHistory("Quantity"), Integer), _
                                                    CType(drHistory("RequestType"), Integer)))
        Next

    End Sub


#End Region
    'CLASS: OBJECTS
    '------------------------------------------------------------------------------------------------------------------------'
#Region "CLASS: OBJECTS"
    '------------------------------------------------------------------------------------------------------------------------'

    Private Class Objects

        ''' <summary>
        ''' Summary of a stored hardcopy. Year and Month are split out so DoCalculation can match a
        ''' loop month directly.
        ''' </summary>
        Friend Class objLicenseRequestCalculationHardcopy
            Public GUID As String
            Public CalculationMonth As Date
            Public DataLength As Integer

            Public Month As Integer
            Public Year As Integer

            Sub New(ByVal _guid As String, ByVal _calculationMonth As Date, ByVal _dataLength As String)

                GUID = _guid
                CalculationMonth = _calculationMonth
                DataLength = CType(_dataLength, Integer)

                Year = CalculationMonth.Year
                Month = CalculationMonth.Month

            End Sub
        End Class
        ''' <summary>
        ''' One history request within the month; RequestType chooses between the new order,
        ''' cancellation and upgrade branches.
        ''' </summary>
        Friend Class objLicenseRequestHistory
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public CreatedDate As Date
            Public Quantity As Integer
            Public RequestType As ServiceRequestType

            Sub New(ByVal _invoiceNumber As String, _
                    ByVal _customerNumber As String, _
                    ByVal _licenseKey As String, _
                    ByVal _createdDate As Date, _
                    ByVal _quantity As Integer, _
                    ByVal _requestType As Integer)

                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                CreatedDate = _createdDate
                Quantity = _quantity
                RequestType = CType(_requestType, ServiceRequestType)

            End Sub
        End Class
        ''' <summary>
        ''' One billing line. GUID is empty for lines built in memory and set only for rows read
        ''' from the calculation table.
        ''' </summary>
        Friend Class objLicenseRequestCalculation
            Public GUID As String
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public UnitPrice As Double
            Public Quantity As Integer
            Public CalculationDays As Integer
            Public CalculationMonth As Date

            Sub New(ByVal _guid As String, _
                    ByVal _invoiceNumber As String, _
                    ByVal _customerNumber As String, _
                    ByVal _licenseKey As String, _
                    ByVal _unitPrice As Double, _
                    ByVal _quantity As Integer, _
                    ByVal _calculationDays As Integer, _
                    ByVal _calculationMonth As Date)

                GUID = _guid
                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                UnitPrice = _unitPrice
                Quantity = _quantity
                CalculationDays = _calculationDays
                CalculationMonth = _calculationMonth


            End Sub
        End Class
        ''' <summary>
        ''' A quantity that takes effect when CalculationMonth is calculated.
        ''' </summary>
        Friend Class objLicenseRequestCalculationUpdates
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public Quantity As Integer
            Public CalculationMonth As Date

            Sub New(ByVal _invoiceNumber As String, _
                    ByVal _customerNumber As String, _
                    ByVal _licenseKey As String, _
                    ByVal _quantity As Integer, _
                    ByVal _calculationMonth As Date)

                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                Quantity = _quantity
                CalculationMonth = _calculationMonth

            End Sub
        End Class
        ''' <summary>
        ''' A line to drop when CalculationMonth is calculated.
        ''' </summary>
        Friend Class objLicenseRequestCalculationCancellations
            Public InvoiceNumber As String
            Public CustomerNumber As String
            Public LicenseKey As String
            Public CalculationMonth As Date

            Sub New(ByVal _invoiceNumber As String, _
                    ByVal _customerNumber As String, _
                    ByVal _licenseKey As String, _
                    ByVal _calculationMonth As Date)

                InvoiceNumber = _invoiceNumber
                CustomerNumber = _customerNumber
                LicenseKey = _licenseKey
                CalculationMonth = _calculationMonth

            End Sub
        End Class

    End Class

#End Region
    'CLASS: RENDERING
    '------------------------------------------------------------------------------------------------------------------------'
#Region "CLASS: RENDERING"
    '------------------------------------------------------------------------------------------------------------------------'

    Private Class Rendering

        ''' <summary>
        ''' Appends one cell to the first row of the result table, so all months sit side by side in
        ''' loop order. The cell holds a link, opened in a new window, back to this page with the
        ''' hardcopy GUID and the file name parts, which Page_Init turns into a download. The
        ''' customer and profile texts are URL-encoded.
        ''' </summary>
        Friend Shared Sub DrawPDFtIcon(tbl_pdfResults As Table, ByVal hardcopyGUID As String, ByVal year As Integer, ByVal month As Integer, ByVal customerDesc As String, ByVal schemeDesc As String)

            tbl_pdfResults.CssClass = "tbl_PdfResults"
            If tbl_pdfResults.Rows.Count = 0 Then
                tbl_pdfResults.Rows.Add(New TableRow)
            End If
            Dim tc As New TableCell
            tbl_pdfResults.Rows(0).Cells.Add(tc)
            tc.HorizontalAlign = HorizontalAlign.Center

            Dim hyperLink As New HyperLink

            hyperLink.NavigateUrl = String.Format("?pdf={0}&y={1}&m={2}&cus={3}&sch={4}", hardcopyGUID, year, month, System.Web.HttpUtility.UrlEncode(customerDesc), System.Web.HttpUtility.UrlEncode(schemeDesc))
            hyperLink.Target = "_blank"

            tc.Controls.Add(hyperLink)

            Dim div_month As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_month.Attributes.Add("class", "div_month")
            hyperLink.Controls.Add(div_month)

            Dim div_date As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_month.Controls.Add(div_date)

            Dim im As New Image
            div_date.Controls.Add(im)

            im.ImageUrl = Consts.URLs.Images.Icons.x48.pdf

            Dim div_filename As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            div_month.Controls.Add(div_filename)

            Dim lb As New Literal
            div_filename.Controls.Add(lb)

            ' The label shows a two-digit month, a slash and the year, e.g. month 3 gives 03/
            ' followed by the year.
            lb.Text = String.Format("{0:00}/{1}", month, year)

        End Sub


        ''' <summary>
        ''' Stylesheet for the PDF header and body, handed to PDF.Layout.CSS.
        ''' </summary>
        Friend Shared Function WriteCSS() As String

            Dim sb As New Text.StringBuilder

            sb.Append(" table          { width:100%; border-collapse:collapse; }")

            sb.Append(" .docheader     { font-size:10pt; font-family:'consolas'; color:gray; }")
            sb.Append(" .docheader td  { padding-right:10pt; }")
            sb.Append(" .docheadervalue { font-weight:bold; color:black; }")
            sb.Append(" .comment       { font-style:italic; font-size:66%; }")
            ' The comment class wraps values such as the customer GUID in square brackets.
            sb.Append(" .comment:before { content:""[""; }")
            sb.Append(" .comment:after { content:']'; }")

            sb.Append(" .result        { font-size:8pt; font-family:'consolas'; }")
            sb.Append(" .result td     { padding:3pt 6pt; }")
            sb.Append(" .nodata        { font-weight:bold; font-size:125%; color:gray; font-style:italic; }")
            sb.Append(" .overheader    { font-weight:bold; font-size:150%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")
            sb.Append(" .header        { font-weight:bold; font-size:125%; border-bottom:solid 1px gray; padding-top:6pt; padding-bottom:6pt; }")

            sb.Append(" .right         { text-align:right; }")
            sb.Append(" .red           { color:red; }")

            Return sb.ToString

        End Function


        ''' <summary>
        ''' Adds one cell. It starts a new row when newRow is set or the table is empty, and
        ''' otherwise appends to the last row.
        ''' </summary>
        Friend Shared Sub AddTD(ByVal tbl As Table, ByVal newRow As Boolean, ByVal text As String, Optional ByVal cssClass As String = "", Optional ByVal colspan As Integer = 1)

            Dim tr As TableRow
            Dim td As TableCell

            If tbl.Rows.Count = 0 Or newRow Then
                tr = New TableRow
                tbl.Rows.Add(tr)
            Else
                tr = tbl.Rows(tbl.Rows.Count - 1)
            End If

            td = New TableCell
            tr.Cells.Add(td)
            td.ColumnSpan = colspan
            td.Attributes.Add("class", cssClass)
            td.Text = text

        End Sub

        ''' <summary>
        ''' Three rows of five cells: month, customer and profile, each value followed by its GUID
        ''' in the comment class, with blank cells keeping the columns aligned. The month uses the
        ''' year-month pattern and the print date uses the short date pattern of the current
        ''' culture.
        ''' </summary>
        Friend Shared Function WriteDocumentHeader(ByVal calculationDate As Date, ByVal customerItem As Telerik.Web.UI.RadComboBoxItem, ByVal schemeItem As Telerik.Web.UI.RadComboBoxItem) As Table

            Dim tbl As New Table

            tbl.CssClass = "docheader"

            AddTD(tbl, True, "Calculation&nbsp;for:")
            AddTD(tbl, False, calculationDate.ToString("y"), "docheadervalue")


            AddTD(tbl, False, "")
            AddTD(tbl, False, "")
            AddTD(tbl, False, Today.ToString("d"))

            AddTD(tbl, True, "Partner:")
            AddTD(tbl, False, customerItem.Text, "docheadervalue")
            AddTD(tbl, False, customerItem.Value, "comment")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")

            AddTD(tbl, True, "Profile:")
            AddTD(tbl, False, schemeItem.Text, "docheadervalue")
            AddTD(tbl, False, schemeItem.Value, "comment")
            AddTD(tbl, False, "")
            AddTD(tbl, False, "")


            Return tbl

        End Function

        ''' <summary>
        ''' Renders the lines as a table with a grand total row on top. A Nothing or empty list
        ''' gives a single "No data to display" cell.
        ''' </summary>
        Friend Shared Function WriteCalculation(ByVal licenseRequestCalculation As List(Of Objects.objLicenseRequestCalculation)) As Table

            Dim tbl As New Table

            tbl.CssClass = "result"

            If licenseRequestCalculation Is Nothing OrElse licenseRequestCalculation.Count = 0 Then
                AddTD(tbl, True, "No data to display", "nodata")
            Else

                AddTD(tbl, True, "Total amount for this month", "overheader", 4)
                ' Placeholder cell for the grand total, filled after the loop because the sum is
                ' not yet known.
                AddTD(tbl, False, "", "overheader right red", 2)

                AddTD(tbl, True, "Invoice number", "header")
                AddTD(tbl, False, "License key", "header")
                AddTD(tbl, False, "Quantity", "header right")
                AddTD(tbl, False, "Unit price", "header right")
                AddTD(tbl, False, "Calculation days", "header right")
                AddTD(tbl, False, "Total amount", "header right")

                Dim sumTotalAmount As Double = 0
                For Each item As Objects.objLicenseRequestCalculation In licenseRequestCalculation
                    ' The amount is prorated on a 30-day basis whatever the month length: quantity
                    ' x days x price / 30, e.g. 5 x 30 x 2.5 / 30 = 12.5.
                    Dim totalAmount As Double = item.Quantity * item.CalculationDays * item.UnitPrice / 30
                    sumTotalAmount += totalAmount
                    AddTD(tbl, True, item.InvoiceNumber)
                    AddTD(tbl, False, item.LicenseKey)
                    AddTD(tbl, False, Strings.Format(item.Quantity, "00"), "right")
                    AddTD(tbl, False, FormatCurrency(item.UnitPrice, 3), "right")

                    AddTD(tbl, False, Strings.Format(item.CalculationDays, "00"), "right")
                    AddTD(tbl, False, FormatCurrency(totalAmount, 3), "right")

                Next

                ' Row 0, cell 1 is the placeholder added above.
                tbl.Rows(0).Cells(1).Text = FormatCurrency(sumTotalAmount, 3)

            End If


            Return tbl

        End Function

    End Class

#End Region
    'CLASS: QUERIES
    '------------------------------------------------------------------------------------------------------------------------'
#Region "CLASS: QUERIES"
    '------------------------------------------------------------------------------------------------------------------------'

    Private Class Queries

        ''' <summary>
        ''' Renders the header and the lines to PDF through the PDF.Layout settings, then stores the
        ''' bytes under a new key from Common.NewGUID. The key is passed back to the caller through
        ''' theGUID.
        ''' </summary>
        Friend Shared Function HardcopySave(ByRef theGUID As String, _
                                            ByVal customerGUID As String, _
                                            ByVal schemeGUID As String, _
                                            ByVal calculationMonth As Date, _
                                            ByVal licenseRequestCalculation As List(Of Objects.objLicenseRequestCalculation), _
                                            ByVal customerItem As Telerik.Web.UI.RadComboBoxItem, _
                                            ByVal schemeItem As Telerik.Web.UI.RadComboBoxItem) As Boolean


            ' The layout is set on PDF itself rather than passed in, so every setting this print
            ' depends on is assigned here before PrintPDF.
            PDF.Layout.CSS.Content = Rendering.WriteCSS
            PDF.Layout.Header.Show = True
            PDF.Layout.Header.ShowOnEveryPage = False
            PDF.Layout.Header.Height = 24
            PDF.Layout.Header.Content = HTML.RenderControl(Rendering.WriteDocumentHeader(calculationMonth, customerItem, schemeItem))

            PDF.Layout.Footer.Show = False

            PDF.Layout.Content.AddBlankPageForDuplex = True
            PDF.Layout.Content.Content = HTML.RenderControl(Rendering.WriteCalculation(licenseRequestCalculation))

            Dim pdfData() As Byte = PDF.PrintPDF()

            theGUID = Common.NewGUID(32)
            Dim fields As New List(Of SQL2.FieldValue)
            fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
            fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
            fields.Add(New SQL2.FieldValue("PDF", pdfData))

            Dim success = SQL2.SaveRow(DBTables.requestCalculationHardcopy, fields, "GUID", theGUID, False)

            Return success

        End Function


        ''' <summary>
        ''' Saves a line dated calculationMonth; the next month finds it through the
        ''' CalculationMonth filter in GetData.
        ''' </summary>
        Friend Shared Function SaveCalculation(ByVal customerGUID As String, _
                                               ByVal schemeGUID As String, _
                                               ByVal invoiceNumber As String, _
                                               ByVal customerNumber As String, _
                                               ByVal licenseKey As String, _
                                               ByVal unitPrice As Double, _
                                               ByVal quantity As Integer, _
                                               ByVal calculationDays As Integer, _
                                               ByVal calculationMonth As Date) As Boolean

            Dim fields As New List(Of SQL2.FieldValue)
            fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
            fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            fields.Add(New SQL2.FieldValue("InvoiceNumber", invoiceNumber))
            fields.Add(New SQL2.FieldValue("CustomerNumber", customerNumber))
            fields.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
            fields.Add(New SQL2.FieldValue("UnitPrice", unitPrice))
            fields.Add(New SQL2.FieldValue("Quantity", quantity))
            fields.Add(New SQL2.FieldValue("CalculationDays", calculationDays))
            fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))

            Dim success = SQL2.SaveRow(DBTables.requestCalculation, fields, "GUID", "", True)

            Return success

        End Function
        ''' <summary>
        ''' Rewrites price, quantity, days and month of the row with this GUID. Moving
        ''' CalculationMonth forward is what carries a line into the next month.
        ''' </summary>
        Friend Shared Function UpdateCalculation(ByVal theGUID As String, _
                                               ByVal unitPrice As Double, _
                                               ByVal quantity As Integer, _
                                               ByVal calculationDays As Integer, _
                                               ByVal calculationMonth As Date) As Boolean

            Dim fields As New List(Of SQL2.FieldValue)
            fields.Add(New SQL2.FieldValue("UnitPrice", unitPrice))
            fields.Add(New SQL2.FieldValue("Quantity", quantity))
            fields.Add(New SQL2.FieldValue("CalculationDays", calculationDays))
            fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))

            Dim success = SQL2.SaveRow(DBTables.requestCalculation, fields, "GUID", theGUID, False)

            Return success

        End Function
        Friend Shared Function RemoveCalculation(ByVal theGUID As String) As Boolean

            Return SQL2.DELETE_FROM_TABLE(DBTables.requestCalculation, theGUID, "GUID")

        End Function

        ''' <summary>
        ''' Records a quantity to apply when calculationMonth is calculated.
        ''' </summary>
        Friend Shared Function SaveCalculationUpdate(ByVal customerGUID As String, _
                                                ByVal schemeGUID As String, _
                                                ByVal invoiceNumber As String, _
                                                ByVal customerNumber As String, _
                                                ByVal licenseKey As String, _
                                                ByVal quantity As Integer, _
                                                ByVal calculationMonth As Date) As Boolean

            Dim fields As New List(Of SQL2.FieldValue)
            fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
            fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            fields.Add(New SQL2.FieldValue("InvoiceNumber", invoiceNumber))
            fields.Add(New SQL2.FieldValue("CustomerNumber", customerNumber))
            fields.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
            fields.Add(New SQL2.FieldValue("Quantity", quantity))
            fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))

            Dim success = SQL2.SaveRow(DBTables.requestCalculationUpdates, fields, "GUID", "", True)

            Return success

        End Function
        ''' <summary>
        ''' Records a line to remove when calculationMonth is calculated.
        ''' </summary>
        Friend Shared Function SaveCalculationCancellation(ByVal customerGUID As String, _
                                                ByVal schemeGUID As String, _
                                                ByVal invoiceNumber As String, _
                                                ByVal customerNumber As String, _
                                                ByVal licenseKey As String, _
                                                ByVal calculationMonth As Date) As Boolean

            Dim fields As New List(Of SQL2.FieldValue)
            fields.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
            fields.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
            fields.Add(New SQL2.FieldValue("InvoiceNumber", invoiceNumber))
            fields.Add(New SQL2.FieldValue("CustomerNumber", customerNumber))
            fields.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
            fields.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))

            Dim success = SQL2.SaveRow(DBTables.requestCalculationCancellations, fields, "GUID", "", True)

            Return success

        End Function


        ''' <summary>
        ''' Deletes the pending updates and cancellations of the pair dated strictly before
        ''' calculationMonth, using the same filter for both tables. It always returns True.
        ''' </summary>
        Friend Shared Function RemoveCalculationUpdatesAndCancellations(ByVal customerGUID As String, _
                                                                 ByVal schemeGUID As String, _
                                                                 ByVal calculationMonth As Date) As Boolean

            Dim sb As New Text.StringBuilder
            sb.AppendFormat("CustomerGUID='{0}'", SqlText(customerGUID))
            sb.AppendFormat(" AND SchemeGUID='{0}'", SqlText(schemeGUID))
            sb.AppendFormat(" AND CalculationMonth<'{0}'", Common.MySqlDate(calculationMonth, True))

            SQL2.DELETE_FROM_TABLE(DBTables.requestCalculationUpdates, sb)
            SQL2.DELETE_FROM_TABLE(DBTables.requestCalculationCancellations, sb)

            Return True

        End Function

    End Class

#End Region


End Class
