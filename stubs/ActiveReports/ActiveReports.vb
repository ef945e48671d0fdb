Option Strict On
Option Explicit On

' Stand-in for DataDynamics.ActiveReports, the commercial report engine with its viewer, printing
' and PDF export, which no registry serves. Only the members RptSK0305_Out and mFrmRptPrint call are
' here. The layout is this stand-in's own plain XML (LoadLayout says its format). Run lays the
' report out on pages of placed texts and lines; the Viewer draws them on screen, Document.Print
' writes them as text to the printer file (PRINTER_FILE) and PdfExport writes them as a PDF through
' PDFsharp with the IPA Gothic font.
Namespace DataDynamics.ActiveReports

    ''' <summary>How a page-number text box counts: All the current page, None the total pages.</summary>
    Public Enum SummaryRunning
        None
        All
    End Enum

    ''' <summary>A control of a section, placed in inches from the section's top left.</summary>
    Public Class ARControl
        Public Property Text As String = ""
        Public Property Visible As Boolean = True
        Public Property Left As Single
        Friend Top, Width, Height As Single
        ''' <summary>The field whose value the control shows; "" for a fixed caption.</summary>
        Friend DataField As String
        Friend Align As StringAlignment
        Friend Size As Single
        Friend Bold As Boolean
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
        Public Property SummaryRunning As SummaryRunning
        ''' <summary>True for a page-number box.</summary>
        Friend IsPage As Boolean
        ''' <summary>The group header whose group the box sums its field over; "" for none.</summary>
        Friend SumGroup As String
        Friend Sum As Decimal
    End Class

    ''' <summary>A line from (Left, Top) to (Left + Width, Top + Height).</summary>
    Public Class Line
        Inherits ARControl
    End Class

    ''' <summary>A band of the report: its controls, height and events.</summary>
    Public Class Section
        Friend Name As String
        Friend Height As Single
        ''' <summary>Group headers: the field whose change starts a new group.</summary>
        Friend DataField As String
        ''' <summary>The bookmarks added while the report ran (the viewer shows no tree).</summary>
        Friend ReadOnly Bookmarks As New List(Of String)
        Public Property Visible As Boolean = True
        Public Property BackColor As Color = Color.Empty
        Public ReadOnly Property Controls As New List(Of ARControl)
        Public Event Format As EventHandler
        Public Event BeforePrint As EventHandler

        Public Sub AddBookmark(ByVal text As String)
            Bookmarks.Add(text)
        End Sub

        Friend Sub subFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub

        Friend Sub subBeforePrint()
            RaiseEvent BeforePrint(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class

    ''' <summary>The sections in layout order, also found by name.</summary>
    Public Class SectionCollection
        Inherits KeyedCollection(Of String, Section)
        Protected Overrides Function GetKeyForItem(ByVal item As Section) As String
            Return item.Name
        End Function
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

    Public Class FieldCollection
        Private ReadOnly mdic As New Dictionary(Of String, Field)

        ''' <summary>Adds an unbound field; a name already there is left as it is.</summary>
        Public Sub Add(ByVal name As String)
            If Not mdic.ContainsKey(name) Then mdic(name) = New Field
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Field
            Get
                Return mdic(name)
            End Get
        End Property

        ''' <summary>The fields' values as they are now.</summary>
        Friend Function fncValues() As Dictionary(Of String, Object)
            Return mdic.ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value.Value)
        End Function
    End Class

    ''' <summary>An unbound report: FetchData supplies the records, Run lays them out on pages.</summary>
    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public Property EOF As Boolean = True
        End Class
        Public Delegate Sub FetchEventHandler(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Property Fields As New FieldCollection
        Public ReadOnly Property Sections As New SectionCollection
        Public Event DataInitialize As EventHandler
        Public Event FetchData As FetchEventHandler

        Private mdoc As Global.DataDynamics.ActiveReports.Document.Document
        Private mpage As Global.DataDynamics.ActiveReports.Document.Page
        ''' <summary>Page width, height and margin (inches), and where the next section goes.</summary>
        Private msngW, msngH, msngM, msngY As Single
        Private mph, mpf As Section
        ''' <summary>Total-page boxes drawn so far, filled in when the run ends.</summary>
        Private mlstTotal As List(Of Global.DataDynamics.ActiveReports.Document.PageItem)

        ''' <summary>The pages made by the last Run.</summary>
        Public ReadOnly Property Document As Global.DataDynamics.ActiveReports.Document.Document
            Get
                Return mdoc
            End Get
        End Property

        ''' <summary>
        ''' Reads the layout from the embedded resource. The root gives the page: w, h and m (margin)
        ''' in inches. Each child is a section named by its class (PageHeader, GroupHeader, Detail,
        ''' GroupFooter, PageFooter) with n name (else the class), h height, f the group's field and
        ''' v="0" hidden; group footers pair with the headers from the inside out. Each section's
        ''' children are its Label, TextBox and Line controls in order: x y w h (h 0.17 unless given,
        ''' lines 0), c caption, f field, a r or c alignment, z font size (8), b="1" bold, v="0"
        ''' hidden; text boxes also s (the group header whose group the field is summed over) or p
        ''' (page number, All or None as SummaryRunning). n attributes only name the controls.
        ''' </summary>
        Public Sub LoadLayout(ByVal type As Type, ByVal resourceName As String)
            Dim doc As New Xml.XmlDocument
            doc.Load(type.Assembly.GetManifestResourceStream(resourceName))
            Dim xr As Xml.XmlElement = doc.DocumentElement
            msngW = fncAttr(xr, "w", 0)
            msngH = fncAttr(xr, "h", 0)
            msngM = fncAttr(xr, "m", 0)
            For Each xs As Xml.XmlElement In xr.SelectNodes("*")
                Dim sec As Section = CType(fncNew(xs.Name), Section)
                sec.Name = If(xs.HasAttribute("n"), xs.GetAttribute("n"), xs.Name)
                sec.Height = fncAttr(xs, "h", 0)
                sec.DataField = xs.GetAttribute("f")
                sec.Visible = xs.GetAttribute("v") <> "0"
                For Each xc As Xml.XmlElement In xs.SelectNodes("*")
                    Dim c As ARControl = CType(fncNew(xc.Name), ARControl)
                    c.Left = fncAttr(xc, "x", 0)
                    c.Top = fncAttr(xc, "y", 0)
                    c.Width = fncAttr(xc, "w", 0)
                    c.Height = fncAttr(xc, "h", If(TypeOf c Is Line, 0, 0.17F))
                    c.Text = xc.GetAttribute("c")
                    c.DataField = xc.GetAttribute("f")
                    c.Visible = xc.GetAttribute("v") <> "0"
                    c.Align = If(xc.GetAttribute("a") = "r", StringAlignment.Far, If(xc.GetAttribute("a") = "c", StringAlignment.Center, StringAlignment.Near))
                    c.Size = fncAttr(xc, "z", 8)
                    c.Bold = xc.GetAttribute("b") = "1"
                    If TypeOf c Is TextBox Then
                        With CType(c, TextBox)
                            .SumGroup = xc.GetAttribute("s")
                            .IsPage = xc.HasAttribute("p")
                            If .IsPage Then .SummaryRunning = CType([Enum].Parse(GetType(SummaryRunning), xc.GetAttribute("p")), SummaryRunning)
                        End With
                    End If
                    sec.Controls.Add(c)
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Shared Function fncNew(ByVal strClass As String) As Object
            Return Activator.CreateInstance(GetType(Section).Assembly.GetType("DataDynamics.ActiveReports." & strClass, True))
        End Function

        Private Shared Function fncAttr(ByVal xe As Xml.XmlElement, ByVal strName As String, ByVal sngDefault As Single) As Single
            If Not xe.HasAttribute(strName) Then Return sngDefault
            Return Single.Parse(xe.GetAttribute(strName), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Runs the report into Document: DataInitialize, then FetchData until EOF. Before each
        ''' record the groups whose field changed are closed with their footers (a change in an outer
        ''' group closes the inner ones too) and opened again with their headers, which also starts
        ''' their sums; then the record's detail is printed and added to every sum. A run with no
        ''' record still makes its one page, with the page header and footer.
        ''' </summary>
        Public Sub Run()
            Dim lstH As List(Of Section) = Sections.Where(Function(s) TypeOf s Is GroupHeader).ToList
            Dim lstF As List(Of Section) = Sections.Where(Function(s) TypeOf s Is GroupFooter).Reverse.ToList
            Dim lstSum As List(Of TextBox) = Sections.SelectMany(Function(s) s.Controls.OfType(Of TextBox)).Where(Function(c) c.SumGroup <> "").ToList
            Dim dicPrev As Dictionary(Of String, Object) = Nothing
            Dim dicCur As Dictionary(Of String, Object)
            Dim intLv As Integer

            mph = Sections.OfType(Of PageHeader).First
            mpf = Sections.OfType(Of PageFooter).First
            mdoc = New Global.DataDynamics.ActiveReports.Document.Document
            mpage = Nothing
            mlstTotal = New List(Of Global.DataDynamics.ActiveReports.Document.PageItem)
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Do
                Dim e As New FetchEventArgs
                RaiseEvent FetchData(Me, e)
                dicCur = If(e.EOF, Nothing, Fields.fncValues)
                intLv = 0
                If dicPrev IsNot Nothing Then
                    intLv = lstH.FindIndex(Function(h) dicCur Is Nothing OrElse Not Equals(dicPrev(h.DataField), dicCur(h.DataField)))
                    If intLv < 0 Then intLv = lstH.Count
                    For i As Integer = lstH.Count - 1 To intLv Step -1
                        subPrint(lstF(i), dicPrev)
                    Next
                End If
                If dicCur Is Nothing Then Exit Do
                For i As Integer = intLv To lstH.Count - 1
                    For Each c As TextBox In lstSum
                        If c.SumGroup = lstH(i).Name Then c.Sum = 0
                    Next
                    subPrint(lstH(i), dicCur)
                Next
                For Each c As TextBox In lstSum
                    c.Sum += Decimal.Parse(CStr(dicCur(c.DataField)), Globalization.NumberStyles.Any)
                Next
                subPrint(Sections.OfType(Of Detail).First, dicCur)
                dicPrev = dicCur
            Loop
            If dicPrev Is Nothing Then dicPrev = Fields.fncValues
            If mpage Is Nothing Then subPageNew(dicPrev)
            subPageEnd(dicPrev)
            For Each it In mlstTotal
                it.Text = CStr(mdoc.Pages.Count)
            Next
        End Sub

        ''' <summary>
        ''' Puts a section out with the record's values: binds its controls (a sum box shows its sum),
        ''' raises Format and, when the section is visible, starts a new page when it does not fit
        ''' above the page footer, raises BeforePrint and draws its background and visible controls.
        ''' </summary>
        Private Sub subPrint(ByVal sec As Section, ByVal dic As Dictionary(Of String, Object))
            For Each c As ARControl In sec.Controls
                If TypeOf c Is TextBox AndAlso CType(c, TextBox).SumGroup <> "" Then
                    c.Text = CType(c, TextBox).Sum.ToString("#,##0")
                ElseIf c.DataField <> "" Then
                    c.Text = Convert.ToString(dic(c.DataField))
                End If
            Next
            sec.subFormat()
            If Not sec.Visible Then Return
            If sec IsNot mph AndAlso sec IsNot mpf AndAlso (mpage Is Nothing OrElse msngY + sec.Height > msngH - msngM - mpf.Height) Then
                If mpage IsNot Nothing Then subPageEnd(dic)
                subPageNew(dic)
            End If
            sec.subBeforePrint()
            If sec.BackColor <> Color.Empty Then
                mpage.Items.Add(New Global.DataDynamics.ActiveReports.Document.PageItem With {
                    .Kind = 2, .Color = sec.BackColor, .X = msngM, .Y = msngY, .W = msngW - 2 * msngM, .H = sec.Height})
            End If
            For Each c As ARControl In sec.Controls.Where(Function(x) x.Visible)
                Dim it As New Global.DataDynamics.ActiveReports.Document.PageItem With {
                    .Kind = If(TypeOf c Is Line, 1, 0), .Text = If(c.Text, ""), .X = msngM + c.Left, .Y = msngY + c.Top,
                    .W = c.Width, .H = c.Height, .Size = c.Size, .Bold = c.Bold, .Align = c.Align}
                If TypeOf c Is TextBox AndAlso CType(c, TextBox).IsPage Then
                    If CType(c, TextBox).SummaryRunning = SummaryRunning.All Then
                        it.Text = CStr(mdoc.Pages.Count)
                    Else
                        mlstTotal.Add(it)
                    End If
                End If
                mpage.Items.Add(it)
            Next
            msngY += sec.Height
        End Sub

        ''' <summary>Starts a new page with the page header at its top.</summary>
        Private Sub subPageNew(ByVal dic As Dictionary(Of String, Object))
            mpage = New Global.DataDynamics.ActiveReports.Document.Page With {.Width = msngW, .Height = msngH}
            mdoc.Pages.Add(mpage)
            msngY = msngM
            subPrint(mph, dic)
        End Sub

        ''' <summary>Ends the page with the page footer at its bottom.</summary>
        Private Sub subPageEnd(ByVal dic As Dictionary(Of String, Object))
            msngY = msngH - msngM - mpf.Height
            subPrint(mpf, dic)
        End Sub
    End Class
End Namespace

Namespace DataDynamics.ActiveReports.Document

    ''' <summary>A text (Kind 0), line (1) or filled box (2) on a page, in inches.</summary>
    Friend Class PageItem
        Friend Kind As Integer
        Friend Text As String
        Friend X, Y, W, H, Size As Single
        Friend Bold As Boolean
        Friend Align As StringAlignment
        Friend Color As Color
    End Class

    Public Class Page
        Friend Width, Height As Single
        Friend ReadOnly Items As New List(Of PageItem)

        ''' <summary>The page's texts as lines from top to bottom, each line's texts from left to right.</summary>
        Public Overrides Function ToString() As String
            Return String.Join(vbLf, Items.Where(Function(it) it.Kind = 0 AndAlso it.Text <> "").GroupBy(Function(it) it.Y).
                OrderBy(Function(g) g.Key).Select(Function(g) String.Join(" ", g.OrderBy(Function(it) it.X).Select(Function(it) it.Text))))
        End Function
    End Class

    Public Class Printer
        Public Property PrinterName As String = ""
    End Class

    Public Class Document
        ''' <summary>The file the printer stand-in writes each print job to (appended).</summary>
        Public Shared ReadOnly PRINTER_FILE As String = Path.Combine(Path.GetTempPath, "sk0305-printer.txt")

        Public ReadOnly Property Pages As New List(Of Page)
        Public ReadOnly Property Printer As New Printer

        ''' <summary>
        ''' Prints the pages on Printer without a dialog: the stand-in appends the job to
        ''' PRINTER_FILE, the printer's name first, then each page as text under a page line.
        ''' </summary>
        Public Sub Print()
            Dim sb As New Text.StringBuilder("プリンター: " & Printer.PrinterName & vbLf)
            For i As Integer = 0 To Pages.Count - 1
                sb.Append("--- " & (i + 1) & " / " & Pages.Count & " ---" & vbLf & Pages(i).ToString & vbLf)
            Next
            File.AppendAllText(PRINTER_FILE, sb.ToString)
        End Sub
    End Class
End Namespace

Namespace DataDynamics.ActiveReports.Viewer

    ''' <summary>Shows a document's pages one under the other at screen size, scrollable.</summary>
    Public Class Viewer
        Inherits ScrollableControl
        Private Const DPI As Single = 96
        Private Const GAP As Integer = 12
        Private mdoc As Global.DataDynamics.ActiveReports.Document.Document

        Public Sub New()
            AutoScroll = True
            DoubleBuffered = True
            BackColor = Color.DimGray
        End Sub

        Public Property Document As Global.DataDynamics.ActiveReports.Document.Document
            Get
                Return mdoc
            End Get
            Set(ByVal value As Global.DataDynamics.ActiveReports.Document.Document)
                mdoc = value
                If value.Pages.Count > 0 Then
                    AutoScrollMinSize = New Size(CInt(value.Pages(0).Width * DPI) + 2 * GAP, value.Pages.Count * (CInt(value.Pages(0).Height * DPI) + GAP) + GAP)
                End If
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mdoc Is Nothing Then Return
            Dim g As Graphics = e.Graphics
            Dim sngY As Single = GAP + AutoScrollPosition.Y
            For Each pg In mdoc.Pages
                Dim rp As New RectangleF(GAP + AutoScrollPosition.X, sngY, pg.Width * DPI, pg.Height * DPI)
                sngY += rp.Height + GAP
                If Not rp.IntersectsWith(e.ClipRectangle) Then Continue For
                g.FillRectangle(Brushes.White, rp)
                For Each it In pg.Items
                    Dim r As New RectangleF(rp.X + it.X * DPI, rp.Y + it.Y * DPI, it.W * DPI, it.H * DPI)
                    Select Case it.Kind
                        Case 0
                            Using f As New Font("IPAGothic", it.Size, If(it.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point),
                                sf As New StringFormat(StringFormatFlags.NoWrap) With {.Alignment = it.Align}
                                g.DrawString(it.Text, f, Brushes.Black, r, sf)
                            End Using
                        Case 1
                            g.DrawLine(Pens.Black, r.Left, r.Top, r.Right, r.Bottom)
                        Case 2
                            Using b As New SolidBrush(it.Color)
                                g.FillRectangle(b, r)
                            End Using
                    End Select
                Next
            Next
        End Sub
    End Class
End Namespace

Namespace DataDynamics.ActiveReports.Export.Pdf

    ''' <summary>Writes a document's pages as a PDF through PDFsharp, texts in IPA Gothic.</summary>
    Public Class PdfExport
        Shared Sub New()
            PdfSharp.Fonts.GlobalFontSettings.FontResolver = New IpaFontResolver
        End Sub

        Public Sub Export(ByVal doc As Global.DataDynamics.ActiveReports.Document.Document, ByVal filePath As String)
            Using pdf As New PdfSharp.Pdf.PdfDocument
                For Each pg In doc.Pages
                    Dim pp As PdfSharp.Pdf.PdfPage = pdf.AddPage
                    pp.Width = PdfSharp.Drawing.XUnit.FromInch(pg.Width)
                    pp.Height = PdfSharp.Drawing.XUnit.FromInch(pg.Height)
                    Using g As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pp)
                        For Each it In pg.Items
                            Dim r As New PdfSharp.Drawing.XRect(it.X * 72, it.Y * 72, it.W * 72, it.H * 72)
                            Select Case it.Kind
                                Case 0
                                    g.DrawString(it.Text, New PdfSharp.Drawing.XFont("IPAGothic", it.Size, If(it.Bold, PdfSharp.Drawing.XFontStyleEx.Bold, PdfSharp.Drawing.XFontStyleEx.Regular)),
                                                 PdfSharp.Drawing.XBrushes.Black, r, New PdfSharp.Drawing.XStringFormat With {.Alignment = CType(it.Align, PdfSharp.Drawing.XStringAlignment), .LineAlignment = PdfSharp.Drawing.XLineAlignment.Near})
                                Case 1
                                    g.DrawLine(PdfSharp.Drawing.XPens.Black, r.Left, r.Top, r.Right, r.Bottom)
                                Case 2
                                    g.DrawRectangle(New PdfSharp.Drawing.XSolidBrush(PdfSharp.Drawing.XColor.FromArgb(it.Color.ToArgb)), r)
                            End Select
                        Next
                    End Using
                Next
                pdf.Save(filePath)
            End Using
        End Sub
    End Class

    ''' <summary>Gives PDFsharp the IPA Gothic font (Debian package fonts-ipafont-gothic) for every family.</summary>
    Friend Class IpaFontResolver
        Implements PdfSharp.Fonts.IFontResolver

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            Return New PdfSharp.Fonts.FontResolverInfo("ipag", bold, italic)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            Return File.ReadAllBytes("/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf")
        End Function
    End Class
End Namespace
