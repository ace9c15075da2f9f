' Turns HTML settings into a PDF, looks up localized strings from ASP.NET global resources, and
' emits client script into the current page. PDF keeps every page, margin and layout setting in
' Shared fields that are written through write-only properties, so they stay set for all later
' PrintPDF calls in the process until overwritten. PrintPDF first calls DefineAreas to convert
' those millimetre settings into ABCpdf rect strings, then lays out the content, header, footer
' and watermark in that order. Resources builds resource keys from a prefix, an id or index and an
' optional suffix, falling back step by step to a marker string. Scripts wraps script text and
' registers it with the handler page taken from HttpContext.Current.
Imports System.DirectoryServices
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Linq
Imports System.Resources
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports WebSupergoo.ABCpdf8

''' <summary>
''' Static facade over ABCpdf: callers set the nested Dimensions and Layout properties, then call
''' PrintPDF, which reads the Friend p-fields directly.
''' </summary>
Public Class PDF

    ''' <summary>
    ''' Page size and margins in millimetres. The defaults of 210 by 297 with margins of 10/0/15/10
    ''' feed the area example traced in DefineAreas.
    ''' </summary>
    Public Class Dimensions


        Friend Shared pPageWidth As Integer = 210
        Public Shared WriteOnly Property PageWidth As Integer 'Dimension in mm
            Set(value As Integer)
                pPageWidth = value
            End Set
        End Property

        Friend Shared pPageHeight As Integer = 297
        Public Shared WriteOnly Property PageHeight As Integer 'Dimension in mm
            Set(value As Integer)
                pPageHeight = value
            End Set
        End Property

        ''' <summary>
        ''' Margins shrink every area except the media box; pBottom also raises the footer and
        ''' content bottoms.
        ''' </summary>
        Public Class Margin
            Friend Shared pTop As Integer = 10
            Public Shared WriteOnly Property Top As Integer 'Dimension in mm
                Set(value As Integer)
                    pTop = value
                End Set
            End Property

            Friend Shared pBottom As Integer = 0
            Public Shared WriteOnly Property Bottom As Integer 'Dimension in mm
                Set(value As Integer)
                    pBottom = value
                End Set
            End Property

            Friend Shared pLeft As Integer = 15
            Public Shared WriteOnly Property Left As Integer 'Dimension in mm
                Set(value As Integer)
                    pLeft = value
                End Set
            End Property

            Friend Shared pRight As Integer = 10
            Public Shared WriteOnly Property Right As Integer 'Dimension in mm
                Set(value As Integer)
                    pRight = value
                End Set
            End Property
        End Class 'Margin

    End Class 'Dimensions

#Region " Document Layout "
    ''' <summary>
    ''' HTML fragments and switches for each page region. Each p-field keeps its default until the
    ''' matching property is set.
    ''' </summary>
    Public Class Layout

        Public Class CSS
            ''' <summary>
            ''' Empty by default, so no style block is prepended. Once Content is set it always
            ''' holds a full style element.
            ''' </summary>
            Friend Shared pContent As String = ""
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    ' Wraps the raw CSS here, so callers pass only rules. The wrapped text is
                    ' prepended to the content and header HTML, but not to the footer HTML.
                    pContent = String.Format("<style type=""text/css"">{0}</style>", value)
                End Set
            End Property
        End Class 'CSS

        Public Class Content
            Friend Shared pContent As String = "&nbsp;"
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property

            ''' <summary>
            ''' When True, PrintPDF appends one empty page if the content page count is odd, which
            ''' keeps the total even.
            ''' </summary>
            Friend Shared pAddBlankPageForDuplex As Boolean
            Public Shared WriteOnly Property AddBlankPageForDuplex As Boolean
                Set(value As Boolean)
                    pAddBlankPageForDuplex = value
                End Set
            End Property
        End Class 'Content

        Public Class Header

            ''' <summary>
            ''' Show and Height interact: DefineAreas reads pHeight even when the header is hidden.
            ''' </summary>
            Friend Shared pShow As Boolean = True
            Public Shared WriteOnly Property Show As Boolean
                Set(value As Boolean)
                    pShow = value
                    ' Zeroing the height lets the first-page content area grow up to the top
                    ' margin. A later Show = True does not restore the old height; Height has to
                    ' be set again.
                    If Not value Then
                        Height = 0
                    End If
                End Set
            End Property

            ''' <summary>
            ''' False by default, so the header is drawn on page 1 only.
            ''' </summary>
            Friend Shared pShowOnEveryPage As Boolean = False
            Public Shared WriteOnly Property ShowOnEveryPage As Boolean
                Set(value As Boolean)
                    pShowOnEveryPage = value
                End Set
            End Property

            Friend Shared pContent As String = "&nbsp;"
            ''' <summary>
            ''' Also sets how far the first-page content starts below the top margin.
            ''' </summary>
            Friend Shared pHeight As Integer = 75 'In mm
            Public Shared WriteOnly Property Height As Integer 'Dimension in mm
                Set(value As Integer)
                    pHeight = value
                End Set
            End Property
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property
        End Class 'Header


        Public Class Footer
            ''' <summary>
            ''' Hiding the footer sets Height to 0, which moves the content bottom down to the
            ''' bottom margin.
            ''' </summary>
            Friend Shared pShow As Boolean = True
            Public Shared WriteOnly Property Show As Boolean
                Set(value As Boolean)
                    pShow = value
                    If Not value Then
                        Height = 0
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True by default, unlike the header, so the footer is drawn on every content page.
            ''' </summary>
            Friend Shared pShowOnEveryPage As Boolean = True
            Public Shared WriteOnly Property ShowOnEveryPage As Boolean
                Set(value As Boolean)
                    pShowOnEveryPage = value
                End Set
            End Property

            Friend Shared pContent As String = "&nbsp;"
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property

            Friend Shared pHeight As Integer = 20 'In mm
            Public Shared WriteOnly Property Height As Integer 'Dimension in mm
                Set(value As Integer)
                    pHeight = value
                End Set
            End Property
        End Class 'Footer

        Public Class Watermark
            ''' <summary>
            ''' Off by default; when on, pContent is drawn as rotated text rather than rendered as
            ''' HTML.
            ''' </summary>
            Friend Shared pShow As Boolean = False
            Public Shared WriteOnly Property Show As Boolean
                Set(value As Boolean)
                    pShow = value
                End Set
            End Property

            Friend Shared pContent As String = "&nbsp;"
            Public Shared WriteOnly Property Content As String
                Set(value As String)
                    pContent = value
                End Set
            End Property
        End Class 'Watermark

    End Class 'Layout
#End Region

#Region " Areas for PDF "

    ''' <summary>
    ''' Rect strings produced by DefineAreas. They are valid only after it runs, and PrintPDF
    ''' recomputes them on every call.
    ''' </summary>
    Shared _mediaBox As String = ""
    Shared _areaHeader As String = ""
    Shared _areaFooter As String = ""
    Shared _areaContent1 As String = ""
    Shared _areaContent2 As String = ""

#End Region

    ''' <summary>
    ''' Builds each area as left, bottom, right, top, with y measured up from the page bottom. With
    ''' the defaults it gives header 15,212-200,287 mm; first-page content 15,20-200,212; later-page
    ''' content 15,20-200,287; footer 15,0-200,20.
    ''' </summary>
    Private Shared Sub DefineAreas()

        '1. Area for html  MEDIA BOX and background
        Dim tArea() As String = {Converts.MilimeterToDidot(0), _
                                Converts.MilimeterToDidot(0), _
                                Converts.MilimeterToDidot(Dimensions.pPageWidth), _
                                Converts.MilimeterToDidot(Dimensions.pPageHeight)}
        ' The media box is joined with commas, while the other areas are joined with spaces.
        _mediaBox = String.Format("{0},{1},{2},{3}", tArea)

        '2. Area for html HEADER
        tArea = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft), _
                           Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop - Layout.Header.pHeight), _
                                Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight), _
                                 Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop)}
        _areaHeader = String.Format("{0} {1} {2} {3}", tArea)

        '3. Area for html CONTENT
        tArea = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft), _
                           Converts.MilimeterToDidot(Dimensions.Margin.pBottom + Layout.Footer.pHeight), _
                                Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight), _
                                 Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop - Layout.Header.pHeight)}
        ' The first page leaves room for the header below the top margin.
        _areaContent1 = String.Format("{0} {1} {2} {3}", tArea)

        '4. Area for html CONTENT next pages
        tArea = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft), _
                           Converts.MilimeterToDidot(Dimensions.Margin.pBottom + Layout.Footer.pHeight), _
                                Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight), _
                                 Converts.MilimeterToDidot(Dimensions.pPageHeight - Dimensions.Margin.pTop)}
        ' Later pages run up to the top margin, because when ShowOnEveryPage is set the header
        ' overlaps this space rather than reserving it.
        _areaContent2 = String.Format("{0} {1} {2} {3}", tArea)

        '5 Area for html FOOTER
        tArea = {Converts.MilimeterToDidot(Dimensions.Margin.pLeft), _
                         Converts.MilimeterToDidot(Dimensions.Margin.pBottom), _
                                Converts.MilimeterToDidot(Dimensions.pPageWidth - Dimensions.Margin.pRight), _
                                 Converts.MilimeterToDidot(Dimensions.Margin.pBottom + Layout.Footer.pHeight)}
        _areaFooter = String.Format("{0} {1} {2} {3}", tArea)

    End Sub

    ''' <summary>
    ''' Returns the finished PDF as bytes. Content is laid out first so the page count is known; the
    ''' header, footer and watermark are then stamped onto those pages.
    ''' </summary>
    Public Shared Function PrintPDF() As Byte()

        ' calculating areas in didot
        ' =================================================
        DefineAreas()

        ' generate PDF with graphics
        ' ============================================
        Dim theDoc As New Doc
        ' Holds the ABCpdf object id of the latest HTML image, which the chaining loop needs.
        Dim theCount As Integer = 0
        Dim pages As Integer = 0
        Dim i As Integer = 0

        ' document area for html (media box)
        ' ============================================
        theDoc.MediaBox.String = _mediaBox

        ' set content area
        ' ================
        theDoc.Rect.String = _areaContent1

        ' + add content without header and footer

        theCount = theDoc.AddImageHtml(Layout.CSS.pContent & Layout.Content.pContent, True, 0, True)
        ' When the HTML overflows the rect, Chainable stays true. Each loop iteration adds a page,
        ' sets the later-page rect and continues the same HTML there.
        While theDoc.Chainable(theCount)
            ' center new page on content area
            theDoc.Page = theDoc.AddPage
            theDoc.Rect.String = _areaContent2
            theCount = theDoc.AddImageToChain(theCount)
        End While

        ' FLATTEN ALL PAGES
        ' ======================================
        For i = 1 To theDoc.PageCount
            ' Flattening runs only after chaining ends, so every content page exists before any
            ' page is flattened.
            theDoc.PageNumber = i
            theDoc.Flatten()
        Next

        ' BLANK PAGE - if duplex is ON
        ' ============================
        pages = theDoc.PageCount
        If Layout.Content.pAddBlankPageForDuplex Then
            If pages Mod 2 = 1 Then theDoc.Page = theDoc.AddPage()
        End If


        ' ADD HEADER
        ' ===========
        If Layout.Header.pShow Then
            ' Rect stays set to the header area for every page in both branches below.
            theDoc.Rect.String = _areaHeader

            ' there will be the same as first page
            If Layout.Header.pShowOnEveryPage Then
                For i = 1 To pages
                    theDoc.PageNumber = i
                    ' Paged is False here, so header HTML taller than the area is not continued
                    ' onto another page.
                    theCount = theDoc.AddImageHtml(Layout.CSS.pContent & Layout.Header.pContent, False, 0, True)
                Next

                ' FLATTEN HEADER
                For i = 1 To theDoc.PageCount
                    theDoc.PageNumber = i
                    theDoc.Flatten()
                Next
            Else
                ' there will be only in the first page
                theDoc.PageNumber = 1
                theCount = theDoc.AddImageHtml(Layout.CSS.pContent & Layout.Header.pContent, False, 0, True)
                theDoc.Flatten()
            End If
        End If

        ' ADD FOOTER
        ' ===========
        If Layout.Footer.pShow Then
            If Layout.Footer.pShowOnEveryPage Then
                theDoc.Rect.String = _areaFooter
                ' Loops only over the content pages counted in pages.
                For i = 1 To pages
                    theDoc.PageNumber = i
                    theCount = theDoc.AddImageHtml(Layout.Footer.pContent, False, 0, True)
                Next

                ' FLATTEN FOOTER
                For i = 1 To theDoc.PageCount
                    theDoc.PageNumber = i
                    theDoc.Flatten()
                Next
            Else
                ' there will be only in the first page
                theDoc.Rect.String = _areaFooter
                ' Footer drawn on page 1 only when ShowOnEveryPage is False.
                theDoc.PageNumber = 1
                theCount = theDoc.AddImageHtml(Layout.Footer.pContent, False, 0, True)
                theDoc.Flatten()
            End If

        End If

        ' ADD WATERMARK
        ' =============
        If Layout.Watermark.pShow Then
            ' Colour and alpha apply to the text added below; an alpha of 128 out of 255 makes it
            ' about half transparent.
            theDoc.Color.String = "210 0 0"         ' RRR = RED GREEN BLUE
            theDoc.Color.Alpha = 128                ' 0 - 255
            ' 1 / 2 evaluates to 0.5, which centres each line horizontally in the rect.
            theDoc.TextStyle.Justification = 1 / 2
            theDoc.TextStyle.Bold = True
            theDoc.TextStyle.Size = 52
            theDoc.Font = theDoc.AddFont("Verdana")

            ' Starts from the full page before rotating and shifting the rect, so the text
            ' placement does not depend on the margins.
            theDoc.Rect.String = _mediaBox
            ' The transform stays on the document, so every AddText below, on every page, is drawn
            ' rotated.
            theDoc.Transform.Rotate(-30, 0, 0) ' In degrees, clockwise
            theDoc.Rect.Move(-200, -280)

            For i = 1 To pages
                theDoc.PageNumber = i
                ' Adds the same text to each content page; the blank duplex page gets none.
                theDoc.AddText(Layout.Watermark.pContent)
            Next

        End If

        ' Serializes the whole document, including the blank page, into PDF bytes.
        Return theDoc.GetData()

    End Function

End Class

''' <summary>
''' Localized string lookup over ResourceManager. Each lookup tries key plus suffix, then the key
''' alone, then returns a visible marker so that missing entries show up on screen.
''' </summary>
Public Class Resources

#Region "Enums"
    ''' <summary>
    ''' Values become zero-padded three-digit key parts, so OK is read from "_general_011". The
    ''' dialog aliases share those numbers and therefore read the same entries.
    ''' </summary>
    Public Enum GeneralStrings
        BrowserTitle = 1
        OK = 11
        Cancel = 12
        dialogOK = OK
        dialogCancel = Cancel
        Yes = 21
        No = 22
        AddNew = 31
        Edit = 32
        Duplicate = 33
        ConfirmDuplicate = 34
        Delete = 35
        ConfirmDelete = 36
        Restore = 37
        Remove = 38
        ConfirmRemove = 39

        SetActivated = 41
        SetDesactivated = 42

        DataSaved = 50
        SaveData = 51
        SaveAndclose = 52

        NoRecords = 61

        RequiredField = 71
    End Enum

#End Region


    ''' <summary>
    ''' Turns spaces and the three operator characters into HTML entities so a browser does not
    ''' break the text there. The output contains none of the replaced characters, so a second pass
    ''' leaves it unchanged.
    ''' </summary>
    Private Shared Sub SetNoWrap(ByRef inStr As String)
        inStr = Replace(inStr, " ", "&nbsp;")
        inStr = Replace(inStr, "-", "&minus;")
        inStr = Replace(inStr, "+", "&plus;")
        inStr = Replace(inStr, "*", "&ast;")
    End Sub

    ''' <summary>
    ''' For language 3 this loads base name "Resources.res_3" from the App_GlobalResources assembly,
    ''' which ASP.NET builds from the global resource files.
    ''' </summary>
    Public Shared Function GetResourceManager(language As Integer) As ResourceManager

        Dim res As String = String.Format("Resources.res_{0}", CStr(language))
        Dim rm As New ResourceManager(res, System.Reflection.Assembly.Load("App_GlobalResources"))

        Return rm
    End Function

    ''' <summary>
    ''' Sets a control's caption from a key built from prefix, control ID and suffix. For example,
    ''' prefix "login", ID "lblName" and suffix "short" try "login_lblName_short", then
    ''' "login_lblName", then produce "(!*)login_lblName".
    ''' </summary>
    Public Shared Sub GetControlString(ByVal rm As ResourceManager, ByVal prefix As String, suffix As String, ByVal noWrap As Boolean, ByRef ctrl As System.Web.UI.Control)
        Dim tResStr As String

        If Not prefix.EndsWith("_") Then
            prefix = prefix & "_"
        End If

        ' Comparing with "" using > is True only for a non-empty suffix, so an empty suffix adds
        ' no underscore.
        If suffix > "" AndAlso Not suffix.StartsWith("_") Then
            suffix = "_" & suffix
        End If

        tResStr = rm.GetString(prefix & ctrl.ID & suffix)
        ' A missing resource comes back as Nothing, which VB treats as equal to "", so both the
        ' missing and the empty case fall through.
        If tResStr = "" And suffix > "" Then
            tResStr = rm.GetString(prefix & ctrl.ID)
        End If

        If tResStr = "" Then
            tResStr = String.Format("(!*){0}{1}", prefix, ctrl.ID)
        End If

        If noWrap Then
            SetNoWrap(tResStr)
        End If

        ' Control types that are not listed are left unchanged with no error.
        If TypeOf (ctrl) Is System.Web.UI.WebControls.Label Then
            CType(ctrl, System.Web.UI.WebControls.Label).Text = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.CheckBox Then
            CType(ctrl, System.Web.UI.WebControls.CheckBox).Text = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.RadioButton Then
            CType(ctrl, System.Web.UI.WebControls.RadioButton).Text = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.Button Then
            CType(ctrl, System.Web.UI.WebControls.Button).Text = tResStr
            CType(ctrl, System.Web.UI.WebControls.Button).ToolTip = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.ImageButton Then
            CType(ctrl, System.Web.UI.WebControls.ImageButton).AlternateText = tResStr
            CType(ctrl, System.Web.UI.WebControls.ImageButton).ToolTip = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.Image Then
            CType(ctrl, System.Web.UI.WebControls.Image).AlternateText = tResStr
            CType(ctrl, System.Web.UI.WebControls.Image).ToolTip = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.HyperLink Then
            CType(ctrl, System.Web.UI.WebControls.HyperLink).Text = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.LinkButton Then
            CType(ctrl, System.Web.UI.WebControls.LinkButton).Text = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.HtmlControls.HtmlButton Then
            CType(ctrl, System.Web.UI.HtmlControls.HtmlButton).InnerHtml = tResStr
        ElseIf TypeOf (ctrl) Is System.Web.UI.HtmlControls.HtmlGenericControl Then
            CType(ctrl, System.Web.UI.HtmlControls.HtmlGenericControl).InnerHtml = tResStr
        End If

    End Sub

    ''' <summary>
    ''' The resource text is used as a format string, with replaceWith in place of {0}. noWrap is
    ''' applied before formatting, so spaces inside replaceWith stay as ordinary spaces.
    ''' </summary>
    Public Shared Function GetGeneralString(ByVal rm As ResourceManager, ByVal index As GeneralStrings, ByVal replaceWith As String, ByVal noWrap As Boolean) As String

        Return String.Format(GetString(rm, "_general", "", index, noWrap), replaceWith)

    End Function

    ''' <summary>
    ''' Only Label and ImageButton are filled; any other WebControl is ignored.
    ''' </summary>
    Public Shared Sub GetGeneralString(ByVal rm As ResourceManager, ByVal index As GeneralStrings, ByVal replaceWith As String, ByVal noWrap As Boolean, ByRef ctrl As System.Web.UI.WebControls.WebControl)

        Dim str As String = GetGeneralString(rm, index, replaceWith, noWrap)

        If TypeOf (ctrl) Is System.Web.UI.WebControls.Label Then
            CType(ctrl, System.Web.UI.WebControls.Label).Text = str
        ElseIf TypeOf (ctrl) Is System.Web.UI.WebControls.ImageButton Then
            CType(ctrl, System.Web.UI.WebControls.ImageButton).AlternateText = str
        End If
    End Sub

    ''' <summary>
    ''' The key is prefix, underscore, the index padded to three digits, then the suffix as given
    ''' with no underscore added. For example, "orders", 5 and "_x" give "orders_005_x".
    ''' </summary>
    Public Shared Function GetString(ByVal rm As ResourceManager, ByVal prefix As String, ByVal suffix As String, ByVal stringIndex As Integer, ByVal noWrap As Boolean) As String

        Dim resStr As String = rm.GetString(String.Format("{0}_{1:000}{2}", prefix, stringIndex, suffix))
        If resStr = "" And suffix > "" Then
            ' The recursive call already returns the marker or the converted text, so the checks
            ' below never see an empty string and the repeated SetNoWrap changes nothing.
            resStr = GetString(rm, prefix, "", stringIndex, noWrap)
        End If

        If resStr = "" Then
            resStr = String.Format("(!*){0}_{1:000}", prefix, stringIndex)
        End If

        If noWrap Then
            SetNoWrap(resStr)
        End If

        Return resStr

    End Function


    ''' <summary>
    ''' Same three-step fallback as GetString, but with a free-text middle part instead of a numeric
    ''' index.
    ''' </summary>
    Public Shared Function GetRightString(ByVal rm As ResourceManager, ByVal prefix As String, ByVal subString As String, ByVal suffix As String, ByVal noWrap As Boolean) As String
        Dim resStr As String = rm.GetString(String.Format("{0}_{1}{2}", prefix, subString, suffix))

        If resStr = "" And suffix > "" Then
            resStr = rm.GetString(String.Format("{0}_{1}", prefix, subString))
        End If

        If resStr = "" Then
            resStr = String.Format("(!*){0}_{1}", prefix, subString)
        End If

        If noWrap Then
            SetNoWrap(resStr)
        End If

        Return resStr

    End Function

    Public Shared Function GetAgentRightString(ByVal rm As ResourceManager, ByVal prefix As String, ByVal subPrefix As String, ByVal value As String, ByVal suffix As String, ByVal noWrap As Boolean) As String
        ' An empty subPrefix gives just value; otherwise the key part is "subPrefix_value". IIf
        ' evaluates both branches, which has no side effects here.
        Dim completeValue As String = CType(IIf(subPrefix = "", value, String.Format("{0}_{1}", subPrefix, value)), String)
        Dim resStr As String = rm.GetString(String.Format("{0}_{1}{2}", prefix, completeValue, suffix))

        If resStr = "" And suffix > "" Then
            resStr = rm.GetString(String.Format("{0}_{1}", prefix, completeValue))
        End If

        If resStr = "" Then
            resStr = String.Format("(!*){0}_{1}", prefix, completeValue)
        End If

        If noWrap Then
            SetNoWrap(resStr)
        End If

        Return resStr

    End Function

    ''' <summary>
    ''' Fills the grid captions from the general strings, each formatted with label. A missing entry
    ''' yields its "(!*)_general_0NN" marker.
    ''' </summary>
    Public Shared Sub SetGridStrings(ByVal rm As ResourceManager, ByVal label As String, ByRef addNew As [String], ByRef edit As [String], _
                                     ByRef duplicate As [String], ByRef confirmDuplicate As [String], ByRef delete As [String], _
                                     ByRef confirmDelete As [String], ByRef restore As [String], ByRef remove As [String], _
                                     ByRef confirmRemove As [String], ByRef setActivated As String, ByRef setDesactivated As String, _
                                     ByRef dataSaved As [String], ByRef noRecords As [String])


        addNew = GetGeneralString(rm, GeneralStrings.AddNew, label, False)
        edit = GetGeneralString(rm, GeneralStrings.Edit, label, False)
        duplicate = GetGeneralString(rm, GeneralStrings.Duplicate, label, False)
        confirmDuplicate = GetGeneralString(rm, GeneralStrings.ConfirmDuplicate, label, False)
        delete = GetGeneralString(rm, GeneralStrings.Delete, label, False)
        confirmDelete = GetGeneralString(rm, GeneralStrings.ConfirmDelete, label, False)
        delete = GetGeneralString(rm, GeneralStrings.Delete, label, False)
        confirmDelete = GetGeneralString(rm, GeneralStrings.ConfirmDelete, label, False)
        restore = GetGeneralString(rm, GeneralStrings.Restore, label, False)
        remove = GetGeneralString(rm, GeneralStrings.Remove, label, False)
        confirmRemove = GetGeneralString(rm, GeneralStrings.ConfirmRemove, label, False)

        setActivated = GetGeneralString(rm, GeneralStrings.SetActivated, label, False)
        setDesactivated = GetGeneralString(rm, GeneralStrings.SetDesactivated, label, False)

        dataSaved = GetGeneralString(rm, GeneralStrings.DataSaved, label, False)
        noRecords = GetGeneralString(rm, GeneralStrings.NoRecords, label, False)

    End Sub


    ''' <summary>
    ''' Group keys become "_phone_Group_" plus the value. Other values are normalized: for example,
    ''' "\Line\Number=5" becomes "__Line__Number=5", then "__Line__Number", then "Line__Number",
    ''' then "_phone_Line__Number".
    ''' </summary>
    Public Shared Function GetPhoneString(ByVal rm As ResourceManager, ByVal paramValue As String, ByVal isGroup As Boolean, ByVal suffix As String, ByVal noWrap As Boolean) As String
        Dim completeKey As String = ""
        If isGroup Then
            completeKey = String.Format("{0}Group_{1}", "_phone_", paramValue)
        Else
            completeKey = Replace(paramValue, "\", "__")
            ' The cut happens only when "=" is past position 0, so a leading "=" stays in the key.
            If completeKey.IndexOf("=") > 0 Then
                completeKey = completeKey.Substring(0, completeKey.IndexOf("="))
            End If
            If completeKey.StartsWith("__") Then
                completeKey = completeKey.Substring(2)
            End If
            completeKey = "_phone_" & completeKey
        End If

        Dim resStr As String = rm.GetString(completeKey & suffix)

        If resStr = "" And suffix > "" Then
            ' Recomputes the key from the original paramValue, because completeKey is local to
            ' each call.
            resStr = GetPhoneString(rm, paramValue, isGroup, "", noWrap)
        End If

        If resStr = "" Then
            ' Unlike the other lookups, a missing entry here yields a readable message instead of
            ' the "(!*)" marker.
            resStr = String.Format("Cannot find resource ""{0}""", completeKey)
        End If

        If noWrap Then
            SetNoWrap(resStr)
        End If

        Return resStr

    End Function

End Class

''' <summary>
''' Produces script markup and places it in the current handler page, either as header literals or
''' through ClientScriptManager registration.
''' </summary>
Public Class Scripts
    Public Shared Function SetScriptTag(ByVal script As String) As String
        ' The script body is framed by CR and tab characters so it sits on its own line in the
        ' rendered page.
        Return String.Format("<script type=""text/javascript"" language=""javascript"">{0}{1}{2}{0}</script>", vbCr, vbTab, script)
    End Function

    Public Shared Function SetFileTag(ByVal fileURL As String) As String
        Return String.Format("{1}{2}<script type=""text/javascript"" language=""javascript"" src=""{0}""></script>", fileURL, vbCr, vbTab)
    End Function


    Public Shared Sub RegisterFileHeader(ByVal fileUrl As String, Optional ByVal key As String = "")
        ' The current handler is cast to Page, so this only works during a page request.
        Dim page As System.Web.UI.Page = HttpContext.Current.CurrentHandler

        If key = "" Then
            key = Common.NewGUID(8)
        End If

        Dim lt As New System.Web.UI.WebControls.Literal()
        lt.Text = SetFileTag(fileUrl)

        ' Requires a head element with runat="server", since page.Header is used directly. Every
        ' call adds another Literal, so the same URL can be included more than once.
        page.Header.Controls.Add(lt)

    End Sub

    Public Shared Sub RegisterBlockHeader(ByVal js As String, Optional ByVal key As String = "")
        Dim page As System.Web.UI.Page = HttpContext.Current.CurrentHandler

        If key = "" Then
            key = Common.NewGUID(8)
        End If

        Dim lt As New System.Web.UI.WebControls.Literal()
        lt.Text = SetScriptTag(js)

        page.Header.Controls.Add(lt)

    End Sub

    Public Shared Sub RegisterClientScriptBlock(ByVal script As String, Optional ByVal key As String = "")

        Dim page As System.Web.UI.Page = HttpContext.Current.CurrentHandler

        If key = "" Then
            key = Common.NewGUID(8)
        End If

        ' ClientScriptManager ignores a second block with the same type and key, so the generated
        ' key lets repeated calls each register. The final True makes ASP.NET add the script tags
        ' itself.
        page.ClientScript.RegisterClientScriptBlock(page.GetType(), key, script, True)

    End Sub

    Public Shared Sub RegStartupScript(ByVal script As String, Optional ByVal key As String = "")

        Dim page As System.Web.UI.Page = HttpContext.Current.CurrentHandler

        If key = "" Then
            key = Common.NewGUID(8)
        End If

        ' Startup scripts are rendered near the end of the form, after the elements they refer to.
        page.ClientScript.RegisterStartupScript(page.GetType(), key, script, True)

    End Sub

    Public Shared Sub RegisterHiddenField(ByVal hiddenFieldName As String, ByVal hiddenFieldInitialValue As String)
        Dim page As System.Web.UI.Page = HttpContext.Current.CurrentHandler
        page.ClientScript.RegisterHiddenField(hiddenFieldName, hiddenFieldInitialValue)
    End Sub

    Public Shared Sub SetAlert(ByVal alertString As String)


        ' Double quotes and line breaks are escaped so the text fits inside the double-quoted
        ' alert argument. The script goes into the header, so the alert runs while the page is
        ' loading.
        Dim script As String = "alert(""" & Replace(Replace(Replace(alertString, """", "\"""), vbCr, "\r"), vbLf, "\n") & """);"

        RegisterBlockHeader(script)

    End Sub

    ''' <summary>
    ''' radAjaxManager is late-bound: any object with a ResponseScripts collection works. Nothing
    ''' means a normal postback, so the script is registered as a startup script instead.
    ''' </summary>
    Public Shared Sub SetHiddenFieldValue(ByVal radAjaxManager As Object, ByVal containerClientID As String, ByVal value As String, ByVal jQuery As Boolean)


        Dim txt As New System.Text.StringBuilder

        ' jQuery mode waits for document ready; plain mode assumes the element already exists when
        ' the script runs.
        If jQuery Then
            txt.Append(" $(document).ready(function() {")
            txt.AppendFormat(" $('#{0}').val('{1}');", containerClientID, JsEscape(value))
            txt.Append(" });")
        Else
            txt.AppendFormat("document.getElementById('{0}').value = '{1}';", containerClientID, JsEscape(value))
        End If

        If radAjaxManager Is Nothing Then
            RegStartupScript(txt.ToString())
        Else
            radAjaxManager.ResponseScripts.Add(txt.ToString())
        End If


    End Sub

    Public Overloads Shared Sub SetInnerHTML(ByVal containerClientID As String, ByVal html As String, ByVal className As String, ByVal usingScriptManager As Boolean, ByVal jQuery As Boolean, Optional ByVal timeOut As Integer = 0)
        ' The key is the text "True" or "False", so on one page only the first call for each flag
        ' value registers a script.
        RegStartupScript(GetInnerHtmlScript(containerClientID, html, className, jQuery, timeOut), CStr(usingScriptManager))
    End Sub

    Public Overloads Shared Sub SetInnerHTML(ByVal containerClientID As String, ByVal html As String, ByVal className As String, ByVal jQuery As Boolean, Optional ByVal timeOut As Integer = 0)
        RegStartupScript(GetInnerHtmlScript(containerClientID, html, className, jQuery, timeOut))
    End Sub

    ''' <summary>
    ''' With an AJAX manager the script is queued on its response; with Nothing it falls back to a
    ''' normal startup registration.
    ''' </summary>
    Public Overloads Shared Sub SetInnerHTML(ByVal RadAjaxManager As Object, ByVal containerClientID As String, ByVal html As String, ByVal className As String, ByVal jQuery As Boolean, Optional ByVal timeOut As Integer = 0)
        If RadAjaxManager Is Nothing Then
            SetInnerHTML(containerClientID, html, className, jQuery, timeOut)
        Else
            RadAjaxManager.ResponseScripts.Add(GetInnerHtmlScript(containerClientID, html, className, jQuery, timeOut))
        End If

    End Sub

    ''' <summary>
    ''' Builds script that sets a container's class and HTML and, if timeOut is above 0, clears both
    ''' after that many seconds. For example, 5 gives 5000 ms.
    ''' </summary>
    Public Shared Function GetInnerHtmlScript(ByVal containerClientID As String, ByVal html As String, ByVal className As String, ByVal jQuery As Boolean, Optional ByVal timeOut As Integer = 0) As String
        Dim txt As New System.Text.StringBuilder
        ' Single quotes become double quotes first, and JsEscape then escapes the rest, so the
        ' HTML fits inside the single-quoted JavaScript literal.
        html = Replace(html, "'", """")
        html = JsEscape(html)

        If jQuery Then
            txt.Append(" $(document).ready(function() {")
            txt.AppendFormat(" $('#{0}').addClass('{1}');", containerClientID, className)
            txt.AppendFormat(" $('#{0}').html('{1}');", containerClientID, html)

            If timeOut > 0 Then
                ' The jQuery timer runs code given as a string and empties the HTML. The plain
                ' branch below resets it to a non-breaking space.
                txt.AppendFormat(" window.setTimeout(""$('#{0}').html(''); $('#{0}').removeClass('{1}');"", {2})", containerClientID, className, timeOut * 1000)
            End If

            txt.Append(" });")
        Else
            txt.AppendFormat("document.getElementById('{0}').className = '{1}';", containerClientID, className)
            txt.AppendFormat("document.getElementById('{0}').innerHTML = '{1}';", containerClientID, html)

            If timeOut > 0 Then
                txt.Append("window.setTimeout(function() {")
                txt.AppendFormat("   document.getElementById('{0}').className = '';", containerClientID)
                txt.AppendFormat("   document.getElementById('{0}').innerHTML = '&nbsp;';", containerClientID)
                ' Doubled braces are written out as a single closing brace, because AppendFormat
                ' treats single braces as placeholders.
                txt.AppendFormat(" }}, {0} );", timeOut * 1000)
            End If

        End If
        Return txt.ToString
    End Function

    ''' <summary>
    ''' Returns Nothing for Nothing. Backslashes are doubled first so the backslashes added by the
    ''' later replacements are not doubled again.
    ''' </summary>
    Private Shared Function JsEscape(ByVal s As String) As String
        If s Is Nothing Then Return s
        Return s.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function


End Class
