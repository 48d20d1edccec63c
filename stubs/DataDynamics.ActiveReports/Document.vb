'*******************************************************************************************
'* Stand-in for the report engine's document, viewer and PDF export: the pages that a run
'* lays out, drawn with System.Drawing; printed through System.Drawing.Printing and written
'* to PDF as page images through PDFsharp.
'*******************************************************************************************
Imports System.Drawing.Printing

Namespace DataDynamics.ActiveReports.Document

    ''' <summary>
    ''' One text or line placed on a page, in inches from the page's top left.
    ''' </summary>
    Public Class PageItem
        Public IsLine As Boolean
        Public Text As String
        Public Font As Font
        Public Alignment As String
        Public Bounds As RectangleF
        Public X1 As Single
        Public Y1 As Single
        Public X2 As Single
        Public Y2 As Single
        Public Weight As Single
    End Class

    Public Class Page
        Public Width As Single
        Public Height As Single
        Public ReadOnly Items As New List(Of PageItem)
        Public ReadOnly Bookmarks As New List(Of String)

        ''' <summary>
        ''' Draws the page in device pixels, at the Graphics' resolution.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics)
            Dim sngX As Single = g.DpiX
            Dim sngY As Single = g.DpiY
            g.PageUnit = GraphicsUnit.Pixel
            For Each itm As PageItem In Items
                If itm.IsLine Then
                    Using pen As New Pen(Color.Black, Math.Max(1.0!, itm.Weight * sngX / 72.0!))
                        g.DrawLine(pen, itm.X1 * sngX, itm.Y1 * sngY, itm.X2 * sngX, itm.Y2 * sngY)
                    End Using
                Else
                    Using fnt As New Font(C_FONT, itm.Font.Size, itm.Font.Style, GraphicsUnit.Point), sf As New StringFormat(StringFormatFlags.NoWrap)
                        sf.Alignment = If(itm.Alignment = "Right", StringAlignment.Far, If(itm.Alignment = "Center", StringAlignment.Center, StringAlignment.Near))
                        sf.LineAlignment = StringAlignment.Center
                        g.DrawString(itm.Text, fnt, Brushes.Black, New RectangleF(itm.Bounds.X * sngX, itm.Bounds.Y * sngY, itm.Bounds.Width * sngX, itm.Bounds.Height * sngY), sf)
                    End Using
                End If
            Next
        End Sub

        ''' <summary>
        ''' The page as a white image at intDpi dots an inch.
        ''' </summary>
        Public Function ToImage(ByVal intDpi As Integer) As Bitmap
            Dim bmp As New Bitmap(CInt(Width * intDpi), CInt(Height * intDpi))
            bmp.SetResolution(intDpi, intDpi)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Draw(g)
            End Using
            Return bmp
        End Function
    End Class

    ''' <summary>
    ''' The printer: a PrintDocument on the printer named in PrinterName (the default when blank).
    ''' </summary>
    Public Class Printer
        Inherits PrintDocument

        Public Property PrinterName() As String
            Get
                Return PrinterSettings.PrinterName
            End Get
            Set(ByVal value As String)
                If value Is Nothing OrElse value.Trim = "" Then
                    PrinterSettings = New PrinterSettings
                Else
                    PrinterSettings.PrinterName = value.Trim
                End If
            End Set
        End Property
    End Class

    Public Class Document
        Public ReadOnly Pages As New List(Of Page)
        Public ReadOnly Printer As New Printer

        ''' <summary>
        ''' Prints every page, as an image, landscape, on Printer.
        ''' </summary>
        Public Sub Print()
            Dim intPage As Integer = 0
            Dim hdlPage As PrintPageEventHandler = Sub(sender As Object, e As PrintPageEventArgs)
                                                       Using bmp As Bitmap = Pages(intPage).ToImage(200)
                                                           e.Graphics.PageUnit = GraphicsUnit.Inch
                                                           e.Graphics.DrawImage(bmp, 0, 0, Pages(intPage).Width, Pages(intPage).Height)
                                                       End Using
                                                       intPage += 1
                                                       e.HasMorePages = intPage < Pages.Count
                                                   End Sub
            If Pages.Count = 0 Then Exit Sub
            Printer.DefaultPageSettings.Landscape = Pages(0).Width > Pages(0).Height
            AddHandler Printer.PrintPage, hdlPage
            Try
                Printer.Print()
            Finally
                RemoveHandler Printer.PrintPage, hdlPage
            End Try
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Viewer

    ''' <summary>
    ''' Shows a document page by page, with buttons for the previous and next page.
    ''' </summary>
    Public Class Viewer
        Inherits UserControl

        Private mDocument As Document.Document
        Private mintPage As Integer
        Private ReadOnly mpicPage As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize}
        Private ReadOnly mlblPage As New System.Windows.Forms.Label With {.AutoSize = True, .Location = New Point(180, 8)}

        Public Sub New()
            Dim pnlTool As New Panel With {.Dock = DockStyle.Top, .Height = 34}
            Dim pnlPage As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.Gray}
            Dim btnPrev As New Button With {.Text = "前頁", .Location = New Point(4, 4)}
            Dim btnNext As New Button With {.Text = "次頁", .Location = New Point(90, 4)}
            AddHandler btnPrev.Click, Sub() subShow(mintPage - 1)
            AddHandler btnNext.Click, Sub() subShow(mintPage + 1)
            pnlTool.Controls.AddRange(New Control() {btnPrev, btnNext, mlblPage})
            pnlPage.Controls.Add(mpicPage)
            Me.Controls.Add(pnlPage)
            Me.Controls.Add(pnlTool)
        End Sub

        Public Property Document() As Document.Document
            Get
                Return mDocument
            End Get
            Set(ByVal value As Document.Document)
                mDocument = value
                subShow(0)
            End Set
        End Property

        Private Sub subShow(ByVal intPage As Integer)
            If mDocument Is Nothing OrElse intPage < 0 OrElse intPage >= mDocument.Pages.Count Then Exit Sub
            mintPage = intPage
            ' Each page is shown as a 96 dpi bitmap, with only the previous and next buttons. The
            ' library's Viewer also has zoom, search and printing on its toolbar.
            mpicPage.Image = mDocument.Pages(intPage).ToImage(96)
            mlblPage.Text = (intPage + 1) & " / " & mDocument.Pages.Count
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Pdf

    ''' <summary>
    ''' Writes a document to a PDF file, one page image to a PDF page, through PDFsharp.
    ''' </summary>
    Public Class PdfExport
        Public Sub Export(ByVal doc As Document.Document, ByVal strFile As String)
            Using pdf As New PdfSharp.Pdf.PdfDocument
                For Each pg As Document.Page In doc.Pages
                    Dim pdfPage As PdfSharp.Pdf.PdfPage = pdf.AddPage()
                    pdfPage.Width = PdfSharp.Drawing.XUnit.FromInch(pg.Width)
                    pdfPage.Height = PdfSharp.Drawing.XUnit.FromInch(pg.Height)
                    ' Each page goes into the PDF as one 150 dpi PNG image, so its text cannot be
                    ' selected or searched. The library's PdfExport writes the text itself with
                    ' its fonts.
                    Using bmp As Bitmap = pg.ToImage(150), stm As New IO.MemoryStream
                        bmp.Save(stm, Imaging.ImageFormat.Png)
                        stm.Position = 0
                        Using gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(pdfPage),
                              img As PdfSharp.Drawing.XImage = PdfSharp.Drawing.XImage.FromStream(stm)
                            gfx.DrawImage(img, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point)
                        End Using
                    End Using
                Next
                pdf.Save(strFile)
            End Using
        End Sub
    End Class

End Namespace
