' Generates and serves monthly billing PDFs for one customer and license scheme. On a normal
' request the page registers a client check and styles and fills two combo boxes. Clicking the
' button runs DoJob, which walks every month from the pair's first license history entry to the
' end of last month. For each month without a stored hardcopy, CalculateThisMonth carries the
' previous month's calculation rows forward, applies this month's new, update and cancellation
' requests, and returns lines that QUERIES_HardcopySave renders to PDF and stores. Each month then
' gets a link back to this page with a pdf parameter, and Page_Init answers it by streaming the
' stored bytes as a download.
Imports System.Collections.Generic
Imports System.Text
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports HelpersBrileVia
Imports HelpersSoldeTia
Imports HelpersAutoprov

Partial Class temp_dev_calculation
    Inherits System.Web.UI.Page

    ' QUERIES
    Private dbt_schemes As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes)
    ''' <summary>
    ''' Table names are resolved per page instance through DB.GetTableName. The calculation table
    ''' holds the rows carried from month to month. The hardcopy table holds generated PDFs, and
    ''' DoJob creates one only when none exists for a customer, scheme and month.
    ''' </summary>
    Private dbt_requestCustomers As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_customers)
    Private dbt_requestLicense As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license)
    Private dbt_requestHistory As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_history)
    Private dbt_requestCalculation As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation)
    Private dbt_requestCalculationHardcopy As String = DB.GetTableName(AutoprovConsts.dbTables.ninja_keys_request_license_calculation_hardcopy)

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        ' A non-empty pdf parameter turns the request into a download of the stored PDF instead of
        ' registering scripts and styles.
        Dim pdfGUID As String = Request.QueryString("pdf")

        If pdfGUID > "" Then
            Dim strCustomer As String
            Dim strPDFName As String
            Dim strMonth As String
            ' The GUID comes from the query string, so backslashes and single quotes are escaped,
            ' as in EscapeSqlLiteral, before it goes into the WHERE text.
            Dim bbPDF() As Byte = CType(SQL2.SELECT_SCALAR_FROM_TABLE(dbt_requestCalculationHardcopy, "PDF", String.Format("GUID='{0}'", pdfGUID.Replace("\", "\\").Replace("'", "''")), GetType(Byte)), Byte())
            Dim strScheme As String
            Dim strYear As String = Request.QueryString("y")
            strMonth = Request.QueryString("m")
            strCustomer = Request.QueryString("cus")
            strScheme = Request.QueryString("sch")
            ' The y, m, cus and sch parameters only shape the download name. cus and sch carry the
            ' display texts written by DrayResultIcon, so characters such as a slash in a company
            ' name are replaced.
            strPDFName = RemoveInvalidFileNameChars(String.Format("calculation_{0}_{1}_{2}_{3}.pdf", strYear, strMonth, strCustomer, strScheme))

            HTTP.ResponseBYTE(bbPDF, strPDFName, HTTP.ResponseType.attachment, False, True)
        Else
            LoadJS()
            LoadCSS()
        End If

    End Sub

    ''' <summary>
    ''' Replaces every character listed by Path.GetInvalidFileNameChars with an asterisk, making one
    ''' pass over the string per listed character.
    ''' </summary>
    Private Function RemoveInvalidFileNameChars(ByVal fileName As String) As String
        For Each invalidChar As Char In System.IO.Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(invalidChar, "*")
        Next

        Return fileName
    End Function

    ''' <summary>
    ''' Prepares a value for embedding inside single quotes in SQL text by doubling backslashes and
    ''' single quotes. Nothing becomes an empty string.
    ''' </summary>
    Private Function EscapeSqlLiteral(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub LoadJS()
        ' Builds a client function checkInputs that returns true only when both Telerik combo
        ' boxes, found by ClientID through $find, hold a non-empty value. The > '' comparison
        ' makes an empty value fail.
        Dim sbJS As New StringBuilder
        Dim strNewLine As String = Environment.NewLine
        sbJS.Append(strNewLine & "function checkInputs() {")
        sbJS.AppendFormat(strNewLine & "  var check1 = $find('{0}').get_value() > '';", cmb_customers.ClientID)
        sbJS.AppendFormat(strNewLine & "  var check2 = $find('{0}').get_value() > '';", cmb_schemes.ClientID)
        sbJS.Append(strNewLine & "        return check1 && check2;")
        sbJS.Append(strNewLine & "}")

        Scripts.RegisterFileHeader("../../js/jquery-1.8.2.min.js", "") ' jQuery 1.8.2 is required,
        Scripts.RegisterBlockHeader(sbJS.ToString, "")
    End Sub

    Private Sub LoadCSS()
        Dim sbCSS As New StringBuilder
        ' Classes for the on-page result table and the month tiles that DrayResultIcon builds; the
        ' block is registered under a fixed key.
        sbCSS.Append(".tbl_PdfResults {margin-top:32px; border-collapse:collapse; font: bold 12px tahoma}")
        sbCSS.Append(".div_month { border:solid 1px gray; width:64px; padding:8px; margin:4px; }")
        sbCSS.Append(".div_month:hover { background:silver; }")

        Styles.RegisterStyleBlock(sbCSS, "css_editor_licensing_calculation")
    End Sub

    Protected Sub cmb_customers_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_customers.Init
        ' Loads every customer row with no filter, binding GUID as the item value and Company as
        ' the text.
        Dim dt As DataTable = SQL2.SELECT_FROM_TABLE(dbt_requestCustomers, "", 0)
        With cmb_customers
            .Width = Unit.Pixel(220)
            .DataSource = dt
            .DataValueField = "GUID"
            .DataTextField = "Company"
            .DataBind()
            ' A blank first item gives the combo an empty value until the user picks a customer,
            ' and checkInputs rejects that empty value.
            .Items.Insert(0, New Telerik.Web.UI.RadComboBoxItem)
        End With
    End Sub

    Protected Sub cmb_schemes_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_schemes.Init
        Dim dt As DataTable
        Dim sbSQL As New Text.StringBuilder
        ' Only schemes referenced by at least one license request are offered: the join pairs each
        ' scheme with its requests, and GROUP BY sch.GUID folds them back to one row per scheme.
        sbSQL.AppendFormat("SELECT sch.GUID, sch.description FROM {0} AS sch, {1} AS req", dbt_schemes, dbt_requestLicense)
        sbSQL.Append(" WHERE sch.GUID=req.SchemeGUID")
        sbSQL.Append(" GROUP BY sch.GUID")
        dt = SQL2.GetDataTable(sbSQL)

        With cmb_schemes
            .Width = Unit.Pixel(280)
            .DataSource = dt
            .DataValueField = "GUID"
            .DataTextField = "description"
            .DataBind()
            .Items.Insert(0, New Telerik.Web.UI.RadComboBoxItem)
        End With

    End Sub

    Protected Sub btn_get_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_get.Click
        DoJob()
    End Sub

    Private Sub DoJob()
        ' Reads the selected GUIDs from both combos, so DoJob depends on the posted selection; the
        ' PDF header and the month links read the same combos again for display text.
        Dim strCustomerGUID As String = cmb_customers.SelectedItem.Value
        Dim strSchemeGUID As String = cmb_schemes.SelectedItem.Value
        ' The earliest history entry for the pair fixes the first month. ORDER BY and LIMIT 1 are
        ' MySQL syntax appended to the condition text.
        Dim myCondition As String = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' ORDER BY CreatedDate ASC LIMIT 1", EscapeSqlLiteral(strCustomerGUID), EscapeSqlLiteral(strSchemeGUID))
        Dim firstMonth As Date = SQL2.SELECT_SCALAR_FROM_TABLE(dbt_requestHistory, "CreatedDate", myCondition, GetType(Date))
        Dim iStartMonth As Integer
        Dim iEndMonth As Integer
        ' The first day of the current month minus one second gives the last moment of the
        ' previous month, so the current, unfinished month is never calculated.
        Dim lastMonth As Date = (New Date(Today.Year, Today.Month, 1)).AddSeconds(-1)

        ' Month bounds per year: the first year starts at the first history month, the last year
        ' ends at lastMonth's month, and years in between run 1 to 12. For example, a first entry
        ' in November of year Y and lastMonth in February of Y+2 gives 11–12, 1–12 and 1–2, which
        ' is 16 months. A first entry in the current month produces no months.
        For y As Integer = firstMonth.Year To lastMonth.Year
            iStartMonth = IIf(y = firstMonth.Year, firstMonth.Month, 1)
            iEndMonth = IIf(y = lastMonth.Year, lastMonth.Month, 12)

            For m As Integer = iStartMonth To iEndMonth
                Dim cMonth As New Date(y, m, 1)
                Dim strMonth As String = HelpersBrileVia.Common.MySqlDate(cMonth, True)
                myCondition = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'", EscapeSqlLiteral(strCustomerGUID), EscapeSqlLiteral(strSchemeGUID), strMonth)
                ' An existing hardcopy for this month is reused as is. VB string comparison treats
                ' a Nothing result as empty, so a missing row falls through to the calculation.
                Dim strHARDCOPY_GUID As String = SQL2.SELECT_SCALAR_FROM_TABLE(dbt_requestCalculationHardcopy, "GUID", myCondition, GetType(String))

                If strHARDCOPY_GUID > "" Then
                    ' Nichts tun

                Else
                    Dim thisMonthCalculation As New List(Of objLicenseRequestCalculation)
                    ' Months must be processed oldest first, because each calculation reads and
                    ' moves the rows left by the month before. The fixed unit price 0.86 is passed
                    ' in. QUERIES_HardcopySave takes strHARDCOPY_GUID ByRef and fills in the new
                    ' GUID, which is why the icon below links to the PDF just created.
                    thisMonthCalculation = CalculateThisMonth(strCustomerGUID, strSchemeGUID, cMonth, 0.86)
                    QUERIES_HardcopySave(strHARDCOPY_GUID, strCustomerGUID, strSchemeGUID, cMonth, thisMonthCalculation)
                End If

                ' Every month in the range gets an icon, whether its PDF was reused or just
                ' created.
                DrayResultIcon(strHARDCOPY_GUID, y, m)
            Next
        Next


    End Sub

    ''' <summary>
    ''' Appends one tile per call as a new cell in the table's single row, so months line up left to
    ''' right in call order. The link points back to this page with the hardcopy GUID plus the year,
    ''' the month and the two combo display texts, which Page_Init uses only for the download name.
    ''' </summary>
    Private Sub DrayResultIcon(hardcopyGUID As String, year As Integer, month As Integer)
        tbl_pdfResults.CssClass = "tbl_PdfResults"

        If tbl_pdfResults.Rows.Count = 0 Then
            tbl_pdfResults.Rows.Add(New TableRow)
        End If

        Dim cell As New TableCell()
        tbl_pdfResults.Rows(0).Cells.Add(cell)
        cell.HorizontalAlign = HorizontalAlign.Center

        Dim lnk As New HyperLink()
        lnk.NavigateUrl = String.Format("calculation.aspx?pdf={0}&y={1}&m={2}&cus={3}&sch={4}", hardcopyGUID, CStr(year), CStr(month), cmb_customers.SelectedItem.Text, cmb_schemes.SelectedItem.Text)
        lnk.Target = "_blank"
        cell.Controls.Add(lnk)

        Dim div_month As New HtmlGenericControl("div")
        div_month.Attributes.Add("class", "div_month")
        lnk.Controls.Add(div_month)

        Dim div_image As New HtmlGenericControl("div")
        div_month.Controls.Add(div_image)

        Dim myImage As New Image()
        div_image.Controls.Add(myImage)
        myImage.ImageUrl = Consts.URLs.Images.Icons.x48.pdf

        Dim div_date As New HtmlGenericControl("div")
        div_month.Controls.Add(div_date)

        Dim lit_text As New Literal()
        div_date.Controls.Add(lit_text)
        ' Tile caption with a zero-padded month; for example, month 3 of year Y shows as 03/Y.
        lit_text.Text = String.Format("{0:00}/{1}", month, year)
    End Sub


    ''' <summary>
    ''' Builds one month's billing lines for a customer and scheme and updates the calculation table
    ''' as a side effect. The previous month's rows are the carried-forward state: each update below
    ''' writes CalculationMonth = thisMonth onto a previous-month row, moving it into this month,
    ''' and the next month's run then reads it as its previous month. Returned lines are built in
    ''' memory with an empty GUID and only feed the PDF.
    ''' </summary>
    Private Function CalculateThisMonth(customerGUID As String, schemeGUID As String, thisMonth As Date, unitPrice As Double) As List(Of objLicenseRequestCalculation)
        Dim result As New List(Of objLicenseRequestCalculation)

        ' calculation last month, next month
        '   relevante Datensätze mit heutigen und nächsten Monat vergleichen
        '       Anzahl und Tage hochzählen
        '   soll > kalkuliert
        '       kalkulierte Tage alle auf 30
        '       Änderung -> "+N"
        '       Differenz -> "+1"
        '           Differenz > 29 -> "+D"
        '       Änderung -> "+N"
        '   soll < kalkuliert
        '       kalkulierte Tage alle auf 30
        '       Änderung -> "-N"
        '       Neukalkulierung für Differenz
        '       Änderung -> "+1"

        ' QUERIES THIS MONTH
        Dim wq_CalculationLastMonth As String = String.Format("CustomerGUID='{0}' AND SchemeGUID='{1}' AND CalculationMonth='{2}'", EscapeSqlLiteral(customerGUID), EscapeSqlLiteral(schemeGUID), HelpersBrileVia.Common.MySqlDate(thisMonth.AddMonths(-1), False))
        Dim dtLastMonthCalculation As DataTable = SQL2.SELECT_FROM_TABLE(dbt_requestCalculation, wq_CalculationLastMonth, 0)
        Dim sbRequests As New StringBuilder
        sbRequests.AppendFormat("CustomerGUID='{0}'", EscapeSqlLiteral(customerGUID))
        sbRequests.Append(" AND ShowIt=1")
        sbRequests.AppendFormat(" AND SchemeGUID='{0}'", EscapeSqlLiteral(schemeGUID))
        ' History is limited to ShowIt=1 entries created between the first second of thisMonth and
        ' one second before the next month. They are ordered oldest first, so later requests for
        ' the same license are processed after earlier ones.
        sbRequests.AppendFormat(" AND CreatedDate BETWEEN '{0}' AND '{1}'", HelpersBrileVia.Common.MySqlDate(thisMonth, True), HelpersBrileVia.Common.MySqlDate(thisMonth.AddMonths(1).AddSeconds(-1), True))
        Dim dtLicenseRequestHistory As DataTable = SQL2.SELECT_FROM_TABLE(dbt_requestHistory, "*", "CreatedDate", SQL2.OrderBY.ascending, sbRequests.ToString, 0)

        ' DATA - ANFORDERUNGEN DIESER MONAT
        Dim licenseRequestLastMonthCalculation As New List(Of objLicenseRequestCalculation)
        For Each dr As DataRow In dtLastMonthCalculation.Rows
            licenseRequestLastMonthCalculation.Add(New objLicenseRequestCalculation(dr.Item("GUID"), dr.Item("InvoiceNumber"), dr.Item("CustomerNumber"), dr.Item("LicenseKey"), dr.Item("UnitPrice"), dr.Item("Quantity"), dr.Item("CalculationDays"), dr.Item("CalculationMonth"), dr.Item("IsCancellation"), dr.Item("UpdateQuantity")))
        Next

        ' DATA - SERVICEANFORDERUNGEN
        Dim licenseRequest_History As New List(Of objLicenseRequestHistory)
        For Each dr As DataRow In dtLicenseRequestHistory.Rows
            licenseRequest_History.Add(New objLicenseRequestHistory(dr.Item("InvoiceNumber"), dr.Item("CustomerNumber"), dr.Item("LicenseKey"), dr.Item("CreatedDate"), dr.Item("Quantity"), dr.Item("RequestType")))
        Next

        ' ERST EINMAL ALLE ALTEN EINTRÄGE LÖSCHEN - NICHT OPTIMAL, ABER RADIKAL
        For Each r As objLicenseRequestCalculation In licenseRequestLastMonthCalculation.FindAll(Function(x) x.IsCancellation = True)
            ' Rows flagged as cancellation in the previous month are deleted, so they are not
            ' carried into this month. The in-memory list still holds them, so the matching below
            ' still sees them.
            SQL2.DELETE_FROM_TABLE(dbt_requestCalculation, r.GUID, "GUID")
        Next

        ' QUERIES NEXT MONTH
        '   wenn letzter Planeintrag nicht Cancellation hat '
        '   krit Status prüfen
        Dim lastRequestCancelled As Boolean = False
        Dim lastRequestQuantity As Integer = 0
        Dim licenseRequestFound As New List(Of objLicenseRequestFound)

        For Each lrh As objLicenseRequestHistory In licenseRequest_History
            ' History entries are matched to previous rows by the triple of InvoiceNumber,
            ' CustomerNumber and LicenseKey. The same triple identifies a license throughout this
            ' method.
            Dim licenseRequestCalculation As List(Of objLicenseRequestCalculation) = licenseRequestLastMonthCalculation.FindAll(Function(x) x.InvoiceNumber = lrh.InvoiceNumber And x.CustomerNumber = lrh.CustomerNumber And x.LicenseKey = lrh.LicenseKey)

            ' SERVICE-ANFORDERUNG IN MONATS-PLAN ANMELDEN
            If licenseRequestCalculation.Count = 0 Then
                ' N.2018 - changed from DaysInMonth to 0 - 30; 31 days are too much for calculation
                ' O.2020 back-changed from 0-30 to DaysInMonth - DayNumber - this month may have 31 days. 0-30 leads to a wrong calculation
                QUERIES_CalculationSave(customerGUID, schemeGUID, lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey, unitPrice, lrh.Quantity, (Date.DaysInMonth(lrh.CreatedDate.Year, lrh.CreatedDate.Month) - lrh.CreatedDate.Day + 1), thisMonth, False, 0)
                ' The result line mirrors the inserted row. Days are pro-rated from the creation
                ' day to month end inclusive: a request on the 10th of a 31-day month gives 31 -
                ' 10 + 1 = 22 days, and one on the 1st gives the full 31.
                result.Add(New objLicenseRequestCalculation("", lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey, unitPrice, lrh.Quantity, (Date.DaysInMonth(lrh.CreatedDate.Year, lrh.CreatedDate.Month) - lrh.CreatedDate.Day + 1), thisMonth, 0, 0))

            Else
                ' Recording the triple here keeps the single-row carry-forward pass below from
                ' handling a license that this month's history already covered.
                licenseRequestFound.Add(New objLicenseRequestFound(lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey))
                ' MONATLICHE AKTUALISIERUNG
                Dim sumQuantity As Integer = 0
                Dim updateQuantity As Integer = 0

                For Each monthRequest In licenseRequestCalculation
                    sumQuantity = sumQuantity + monthRequest.Quantity
                    ' Quantities of all matching rows are summed. The loop keeps the last positive
                    ' UpdateQuantity in list order, or 0 when none is set.
                    If monthRequest.UpdateQuantity > 0 Then updateQuantity = monthRequest.UpdateQuantity
                Next

                ' Only the cancellation and update request types act here; any other type for a
                ' known license is just recorded as found.
                If lrh.RequestType = HelpersSoldeTia.Enums.ServiceRequestType.cancellation Then
                    ' in den monat eintragen, voller Satz, IsCancellation-Satz
                    lastRequestCancelled = True
                    lastRequestQuantity = updateQuantity
                    ' A cancellation adds a 30-day line for the summed quantity and writes nothing
                    ' to the table in this branch.
                    result.Add(New objLicenseRequestCalculation("", lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey, unitPrice, sumQuantity, 30, thisMonth, -1, 0))

                ElseIf lrh.RequestType = HelpersSoldeTia.Enums.ServiceRequestType.update Then
                    ' wenn verändert hat sich
                    '   Wenn Aktualisierungssatz kleiner Monatssatz
                    If lrh.Quantity > sumQuantity Then
                        '   neuen Aktualisierungssatz bis heute - monat 30 IsCancellation=True? - anmelden
                        QUERIES_CalculationSave(customerGUID, schemeGUID, lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey, unitPrice, lrh.Quantity, (Date.DaysInMonth(lrh.CreatedDate.Year, lrh.CreatedDate.Month) - lrh.CreatedDate.Day + 1), thisMonth, False, 0)
                        '   Geplante Version von Satz-ID auslesen - geplante Tage - vormonatliche Aktualisierungsmenge USE licenseRequestLastMonthCalculation
                        '   Monat geplante Tage auf 30 setzen
                        '   neuen Monatssatz anmelden
                        QUERIES_CalculationUpdate(licenseRequestCalculation(0).GUID, unitPrice, licenseRequestCalculation(0).Quantity, 30, thisMonth, False, 0)
                        ' An increase yields two lines: the new quantity pro-rated from its
                        ' creation day, and the old summed quantity for the full 30 days. For
                        ' example, with a summed 5 and an update to 8 on the 16th of a 30-day
                        ' month, a row of 8 for 15 days is inserted and the first old row moves to
                        ' this month with its own quantity and 30 days.
                        result.Add(New objLicenseRequestCalculation("", lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey, unitPrice, lrh.Quantity, (Date.DaysInMonth(lrh.CreatedDate.Year, lrh.CreatedDate.Month) - lrh.CreatedDate.Day + 1), thisMonth, 0, 0))
                        result.Add(New objLicenseRequestCalculation("", lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey, unitPrice, sumQuantity, 30, thisMonth, 0, 0))

                    Else
                        ' Wenn Aktualisierungssatz größer Monatssatz
                        '  nicht anzumelden; ohne Auswirkung auf den Tagespreis

                        ' N.2018 - Update due to new, pre-calculated update data input
                        '          Quantity, UnitPrice have to rendered and put in the table 'request_data_calculation' at the master-calc 'CalculateLicences' in module_billing.vb from the advanced calculation
                        '          But usually, Update quantity must be put in in line 1196 & 1218 from the master-calc, too
                        '          I was able to formulate new values from the 'Update-line' for the monthly calculation with some advanced queries !!!
                        QUERIES_CalculationUpdate(licenseRequestCalculation(0).GUID, unitPrice, sumQuantity, 30, thisMonth, False, lrh.Quantity)
                        ' When the new quantity is not larger, the first old row moves to this
                        ' month with the summed quantity and 30 days. The new quantity goes into
                        ' UpdateQuantity instead of changing this month's billing, and a later
                        ' month's run reads that stored value.
                        result.Add(New objLicenseRequestCalculation("", lrh.InvoiceNumber, lrh.CustomerNumber, lrh.LicenseKey, unitPrice, sumQuantity, 30, thisMonth, 0, 0))
                    End If

                End If
            End If

        Next

        ' get all individual items -> licenseRequestCalculation
        Dim licIndividualCalculation As New List(Of objLicenseRequestCalculation)
        For Each licReq As objLicenseRequestCalculation In licenseRequestLastMonthCalculation
            ' Collects the first previous-month row of each distinct license triple, so the loop
            ' below visits each license once even when it has several rows.
            If Not licIndividualCalculation.Exists(Function(obj) obj.InvoiceNumber = licReq.InvoiceNumber And obj.CustomerNumber = licReq.CustomerNumber And obj.LicenseKey = licReq.LicenseKey) Then licIndividualCalculation.Add(licReq)
        Next

        ' MONATLICHE AKTUALISIERUNG - Monatssatz vormonat > 0
        For Each r As objLicenseRequestCalculation In licIndividualCalculation
            Dim items As List(Of objLicenseRequestCalculation) = licenseRequestLastMonthCalculation.FindAll(Function(x) x.InvoiceNumber = r.InvoiceNumber And x.CustomerNumber = r.CustomerNumber And x.LicenseKey = r.LicenseKey)

            ' A license with one previous row and no history this month is carried forward at 30
            ' days. If that row held a pending UpdateQuantity, its quantity becomes that value and
            ' UpdateQuantity is reset to 0; otherwise only days and month change.
            If items.Count < 2 Then
                ' Datensatz existiert nur einmal
                If licenseRequestFound.FindAll(Function(x) x.InvoiceNumber = r.InvoiceNumber And x.CustomerNumber = r.CustomerNumber And x.LicenseKey = r.LicenseKey).Count = 0 Then
                    If r.UpdateQuantity > 0 Then
                        QUERIES_CalculationUpdate(r.GUID, unitPrice, r.UpdateQuantity, 30, thisMonth, False, 0)
                    Else
                        QUERIES_CalculationUpdate(r.GUID, 30, thisMonth)
                    End If
                    ' The output line uses the quantity read from the previous month's row.
                    result.Add(New objLicenseRequestCalculation("", r.InvoiceNumber, r.CustomerNumber, r.LicenseKey, unitPrice, r.Quantity, 30, thisMonth, 0, 0))
                End If

            Else
                ' Unzählige Satz-Aktualisierungen z.B. tägl. Update - 1.ter Satz gewinnt; Summe von Quantity wird in den 1. Satz aufsummiert
                Dim sumQuantity As Integer = 0

                ' Several rows for one license are merged: quantities are summed, every row after
                ' the first is deleted, and the first row takes the sum with 30 days. For example,
                ' rows of 2, 3 and 1 leave one row of 6. This runs whether or not the license had
                ' history this month, so it follows any write made to the first row above.
                For Each itm In items
                    sumQuantity += itm.Quantity
                Next

                For i As Integer = 1 To items.Count - 1
                    SQL2.DELETE_FROM_TABLE(dbt_requestCalculation, items(i).GUID, "GUID")
                Next

                QUERIES_CalculationUpdate(items(0).GUID, unitPrice, sumQuantity, 30, thisMonth, False, 0)
                result.Add(New objLicenseRequestCalculation("", r.InvoiceNumber, r.CustomerNumber, r.LicenseKey, unitPrice, sumQuantity, 30, thisMonth, 0, 0))

            End If

        Next

        ' The list is returned as built, so one license can contribute lines from both passes.
        Return result

    End Function

    ''' <summary>
    ''' Writes the month, the quantity and the cancellation flag as 1 or 0 onto the existing row
    ''' with this GUID. Days, price and UpdateQuantity stay as stored.
    ''' </summary>
    Private Function QUERIES_CalculationUpdate(theGUID As String, calculationMonth As Date, quantity As Integer, isCancellation As Boolean) As Boolean
        Dim wqlist As New List(Of SQL2.FieldValue)
        wqlist.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
        wqlist.Add(New SQL2.FieldValue("Quantity", quantity))
        wqlist.Add(New SQL2.FieldValue("IsCancellation", IIf(isCancellation, 1, 0)))

        Return SQL2.SaveRow(dbt_requestCalculation, wqlist, "GUID", theGUID, False)
    End Function

    ''' <summary>
    ''' Moves a row to calculationMonth and sets its days, leaving quantity, price and
    ''' UpdateQuantity untouched. It is used when a single row is carried forward without a pending
    ''' update.
    ''' </summary>
    Private Function QUERIES_CalculationUpdate(theGUID As String, calculationDays As Integer, calculationMonth As Date) As Boolean
        Dim wqlist As New List(Of SQL2.FieldValue)
        wqlist.Add(New SQL2.FieldValue("CalculationDays", calculationDays))
        wqlist.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))

        Return SQL2.SaveRow(dbt_requestCalculation, wqlist, "GUID", theGUID, False)
    End Function

    ''' <summary>
    ''' Rewrites all billing fields of one existing row. Passing updateQuantity 0 clears any pending
    ''' update.
    ''' </summary>
    Private Function QUERIES_CalculationUpdate(theGUID As String, unitPrice As Double, quantity As Integer, calculationDays As Integer, calculationMonth As Date, isCancellation As Boolean, updateQuantity As Integer) As Boolean
        Dim wqlist As New List(Of SQL2.FieldValue)
        wqlist.Add(New SQL2.FieldValue("UnitPrice", unitPrice))
        wqlist.Add(New SQL2.FieldValue("Quantity", quantity))
        wqlist.Add(New SQL2.FieldValue("CalculationDays", calculationDays))
        wqlist.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
        wqlist.Add(New SQL2.FieldValue("IsCancellation", IIf(isCancellation, 1, 0)))
        wqlist.Add(New SQL2.FieldValue("UpdateQuantity", updateQuantity))

        Return SQL2.SaveRow(dbt_requestCalculation, wqlist, "GUID", theGUID, False)
    End Function

    ''' <summary>
    ''' Writes a new calculation row with every field. Unlike the update overloads, it passes an
    ''' empty key and True to SaveRow.
    ''' </summary>
    Private Function QUERIES_CalculationSave(customerGUID As String, schemeGUID As String, invoiceNumber As String, customerNumber As String, licenseKey As String, unitPrice As Double, quantity As Integer, calculationDays As Integer, calculationMonth As Date, isCancellation As Boolean, updateQuantity As Integer) As Boolean
        Dim wqlist As New List(Of SQL2.FieldValue)
        wqlist.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
        wqlist.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
        wqlist.Add(New SQL2.FieldValue("InvoiceNumber", invoiceNumber))
        wqlist.Add(New SQL2.FieldValue("CustomerNumber", customerNumber))
        wqlist.Add(New SQL2.FieldValue("LicenseKey", licenseKey))
        wqlist.Add(New SQL2.FieldValue("UnitPrice", unitPrice))
        wqlist.Add(New SQL2.FieldValue("Quantity", quantity))
        wqlist.Add(New SQL2.FieldValue("CalculationDays", calculationDays))
        wqlist.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
        wqlist.Add(New SQL2.FieldValue("IsCancellation", IIf(isCancellation, 1, 0)))
        wqlist.Add(New SQL2.FieldValue("UpdateQuantity", updateQuantity))

        Return SQL2.SaveRow(dbt_requestCalculation, wqlist, "GUID", "", True)
    End Function

    ''' <summary>
    ''' Renders the month's lines to a PDF and stores it under a new GUID. All PDF layout members
    ''' are set before PrintPDF, which produces the bytes: the header is the rendered document
    ''' header table and the body is the rendered calculation table. theGUID is assigned before
    ''' SaveRow, so the caller holds the new GUID even if the save returns False.
    ''' </summary>
    Private Function QUERIES_HardcopySave(ByRef theGUID As String, customerGUID As String, schemeGUID As String, calculationMonth As Date, licenseRequestCalculation As List(Of objLicenseRequestCalculation)) As Boolean
        ' PDF SAVE
        PDF.Layout.CSS.Content = WriteCSS()
        PDF.Layout.Header.Show = True
        PDF.Layout.Header.ShowOnEveryPage = False
        PDF.Layout.Header.Height = 36
        PDF.Layout.Header.Content = HTML.RenderControl(WriteDocumentHeader(calculationMonth))
        PDF.Layout.Footer.Show = False
        PDF.Layout.Content.Content = HTML.RenderControl(WriteCalculation(licenseRequestCalculation))

        Dim wqlist As List(Of SQL2.FieldValue)
        Dim bbPDF() As Byte = PDF.PrintPDF()

        theGUID = HelpersBrileVia.Common.NewGUID(32)
        wqlist = New List(Of SQL2.FieldValue)
        wqlist.Add(New SQL2.FieldValue("CustomerGUID", customerGUID))
        wqlist.Add(New SQL2.FieldValue("SchemeGUID", schemeGUID))
        wqlist.Add(New SQL2.FieldValue("CalculationMonth", calculationMonth))
        wqlist.Add(New SQL2.FieldValue("PDF", bbPDF))

        Return SQL2.SaveRow(dbt_requestCalculationHardcopy, wqlist, "GUID", theGUID, False)
    End Function

    ''' <summary>
    ''' Style sheet for the PDF. The .result and .docheader classes match the tables built by
    ''' WriteCalculation and WriteDocumentHeader.
    ''' </summary>
    Private Function WriteCSS() As String
        Dim result As String

        ' non-data
        'empty
        'header
        'subheader
        'subtotal
        '-----------------
        '.total

        ' PDF - STYLES
        Dim sb As New StringBuilder
        sb.Append(" table { font-family:tahoma; font-size:11px; border-collapse:collapse; }")
        sb.Append(" table td { padding-right:16px; }")
        sb.Append(" .empty td { padding-top:8px; padding-bottom:8px; }")
        sb.Append(" .header td, .subheader td, .subtotal td { font-weight:bold; border-bottom:solid 1px gray; padding-top:8px; padding-bottom:8px; }")
        sb.Append(" .result { font-family:'Courier New'; }")
        sb.Append(" .docheader { font-family:'Courier New'; }")
        sb.Append(" .docheader .th1 { font-weight:bold; }")
        sb.Append(" .docheader .td1 { font-weight:bold; }")

        result = sb.ToString
        Return result
    End Function

    ''' <summary>
    ''' Adds a cell to the last row, or to a new row when newRow is True or the table has no rows
    ''' yet, so the first call always creates a row. The class is set through Attributes, and the
    ''' text is set as plain cell text.
    ''' </summary>
    Private Sub AddTD(tbl As Table, newRow As Boolean, text As String, cssClass As String, Optional colspan As Integer = 1)
        Dim cRow As TableRow
        If tbl.Rows.Count = 0 Or newRow Then
            cRow = New TableRow
            tbl.Rows.Add(cRow)
        Else
            cRow = tbl.Rows(tbl.Rows.Count - 1)
        End If
        Dim cTD As New TableCell
        cRow.Cells.Add(cTD)
        cTD.ColumnSpan = colspan
        cTD.Attributes.Add("class", cssClass)
        cTD.Text = text
    End Sub

    ''' <summary>
    ''' Builds three labelled rows: the title with the month formatted as MM / yyyy, then the
    ''' customer and the scheme, each with display text and GUID read from the combos. It must run
    ''' while their selections are set.
    ''' </summary>
    Private Function WriteDocumentHeader(calculationDate As Date) As Table
        Dim result As New Table
        result.CssClass = "docheader"

        AddTD(result, True, "Abrechnung", "H1", 1)
        AddTD(result, True, Format(calculationDate, "MM / yyyy"), "H1", 2)

        AddTD(result, True, "Partner:", "th1", 1)
        AddTD(result, False, cmb_customers.SelectedItem.Text, "td1", 1)
        AddTD(result, False, cmb_customers.SelectedItem.Value, "td1", 1)

        AddTD(result, True, "Profile:", "th1", 1)
        AddTD(result, False, cmb_schemes.SelectedItem.Text, "td1", 1)
        AddTD(result, False, cmb_schemes.SelectedItem.Value, "td1", 1)

        Return result
    End Function

    Private Function WriteCalculation(licenseRequestCalculation As List(Of objLicenseRequestCalculation)) As Table
        Dim result As New Table
        result.CssClass = "result"


        ' caluclation part
        If licenseRequestCalculation Is Nothing OrElse licenseRequestCalculation.Count = 0 Then
            ' An empty or Nothing list still yields a table, so the PDF always has a body.
            AddTD(result, True, "No data to display", "", 1)

        Else
            For Each rnc As objLicenseRequestCalculation In licenseRequestCalculation
                ' Price treats every month as 30 days: quantity times days times unit price,
                ' divided by 30. For example, 5 licenses for 21 days at 0.86 give 5 × 21 × 0.86 /
                ' 30 = 3.01. A 30-day line equals quantity times unit price, and a pro-rated
                ' 31-day line comes to 31/30 of that.
                Dim dblPrice As Double = ((rnc.Quantity * rnc.CalculationDays) * rnc.UnitPrice) / 30
                AddTD(result, True, rnc.InvoiceNumber, "")
                AddTD(result, False, rnc.LicenseKey, "")
                AddTD(result, False, Format(rnc.Quantity, "00"), "")
                ' Currency values use three decimals and the current culture's format, while
                ' counts are zero-padded to two digits.
                AddTD(result, False, FormatCurrency(rnc.UnitPrice, 3), "")
                AddTD(result, False, Format(rnc.CalculationDays, "00"), "")
                AddTD(result, False, FormatCurrency(dblPrice, 3), "")
            Next

        End If

        Return result
    End Function

    ''' <summary>
    ''' Holds one request's identity triple, creation date, quantity and two flags set at
    ''' construction.
    ''' </summary>
    Friend Class objLicenseRequest
        Public InvoiceNumber As String
        Public CustomerNumber As String
        Public LicenseKey As String
        Public CreatedDate As Date
        Public Quantity As Integer
        Public FullMonth As Boolean
        Public DoNotAddNextMonth As Boolean

        Public Sub New(_invoiceNumber As String,
                       _customerNumber As String,
                       _licenseKey As String,
                       _createdDate As Date,
                       _quantity As Integer,
                       _fullMonth As Boolean,
                       _doNotAddNextMonth As Boolean)
            InvoiceNumber = _invoiceNumber
            CustomerNumber = _customerNumber
            LicenseKey = _licenseKey
            CreatedDate = _createdDate
            Quantity = _quantity
            FullMonth = _fullMonth
            DoNotAddNextMonth = _doNotAddNextMonth
        End Sub
    End Class

    ''' <summary>
    ''' One license history entry as read in CalculateThisMonth. The integer request type from the
    ''' row is converted to the enum on assignment.
    ''' </summary>
    Friend Class objLicenseRequestHistory
        Public InvoiceNumber As String
        Public CustomerNumber As String
        Public LicenseKey As String
        Public CreatedDate As Date
        Public Quantity As Integer
        Public RequestType As HelpersSoldeTia.Enums.ServiceRequestType

        Public Sub New(_invoiceNumber As String,
                       _customerNumber As String,
                       _licenseKey As String,
                       _createdDate As Date,
                       _quantity As Integer,
                       _requestType As Integer)
            InvoiceNumber = _invoiceNumber
            CustomerNumber = _customerNumber
            LicenseKey = _licenseKey
            CreatedDate = _createdDate
            Quantity = _quantity
            RequestType = _requestType
        End Sub
    End Class

    ''' <summary>
    ''' Holds a quantity for one license triple in a given month and year.
    ''' </summary>
    Friend Class objLicenseUpdateQuantity
        Public InvoiceNumber As String
        Public CustomerNumber As String
        Public LicenseKey As String
        Public Month As Integer
        Public Year As Integer
        Public Quantity As Integer

        Public Sub New(_invoiceNumber As String,
                       _customerNumber As String,
                       _licenseKey As String,
                       _month As Integer,
                       _year As Integer,
                       _quantity As Integer)
            InvoiceNumber = _invoiceNumber
            CustomerNumber = _customerNumber
            LicenseKey = _licenseKey
            Month = _month
            Year = _year
            Quantity = _quantity
        End Sub
    End Class

    ''' <summary>
    ''' One calculation line, either loaded from the calculation table with its GUID or built for
    ''' the PDF with an empty GUID.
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
        Public IsCancellation As Boolean
        Public UpdateQuantity As Integer

        Public Sub New(_guid As String,
                       _invoiceNumber As String,
                       _customerNumber As String,
                       _licenseKey As String,
                       _unitPrice As Double,
                       _quantity As Integer,
                       _calculationDays As Integer,
                       _calculationMonth As Date,
                       _isCancellation As Integer,
                       _updateQuantity As Integer)
            GUID = _guid
            InvoiceNumber = _invoiceNumber
            CustomerNumber = _customerNumber
            LicenseKey = _licenseKey
            UnitPrice = _unitPrice
            Quantity = _quantity
            CalculationDays = _calculationDays
            CalculationMonth = _calculationMonth
            ' IsCancellation is True only for an integer argument of exactly 1; any other value
            ' gives False.
            IsCancellation = _isCancellation = 1
            UpdateQuantity = _updateQuantity

        End Sub
    End Class

    ''' <summary>
    ''' Key-only record of a license triple that had history this month, checked by the
    ''' carry-forward pass in CalculateThisMonth.
    ''' </summary>
    Friend Class objLicenseRequestFound
        Public InvoiceNumber As String
        Public CustomerNumber As String
        Public LicenseKey As String

        Public Sub New(_invoiceNumber As String,
                       _customerNumber As String,
                       _licenseKey As String)
            InvoiceNumber = _invoiceNumber
            CustomerNumber = _customerNumber
            LicenseKey = _licenseKey

        End Sub
    End Class

End Class
