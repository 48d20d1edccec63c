'*******************************************************************************************
'* Stand-in for the report engine (DataDynamics.ActiveReports). It loads a plain XML layout,
'* runs the report over the records that FetchData hands it, and lays the visible controls of
'* each section out on pages: page header on each page, group header on each new group key,
'* group footer with its subtotals before the next group, page footer at the bottom.
'*******************************************************************************************
Imports System.Xml
Imports DataDynamics.ActiveReports.Document

Namespace DataDynamics.ActiveReports

    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    ''' <summary>
    ''' A control of a section. Positions and sizes are in inches, the line weight in points.
    ''' </summary>
    Public MustInherit Class ARControl
        Public Name As String = ""
        Public Left As Single
        Public Top As Single
        Public Width As Single
        Public Height As Single
        Public Visible As Boolean = True
    End Class

    Public Class Label
        Inherits ARControl
        Public Text As String = ""
        Public DataField As String = ""
        Public Font As New Font(C_FONT, 9.75!)
        ''' <summary>
        ''' Left, Center or Right.
        ''' </summary>
        Public Alignment As String = "Left"
    End Class

    Public Class TextBox
        Inherits Label
        Public SummaryRunning As SummaryRunning = SummaryRunning.None
        ''' <summary>
        ''' None, SubTotal (the sum of DataField over the group) or PageCount.
        ''' </summary>
        Public SummaryType As String = "None"
        Public OutputFormat As String = ""
    End Class

    Public Class Line
        Inherits ARControl
        Public X1 As Single
        Public Y1 As Single
        Public X2 As Single
        Public Y2 As Single
        Public LineWeight As Single = 1
    End Class

    Public MustInherit Class Section
        Public Name As String = ""
        Public Height As Single
        Public ReadOnly Controls As New List(Of ARControl)
        Public Event Format As EventHandler
        Friend mstrBookmark As New List(Of String)

        Friend Sub subFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub

        Public Sub AddBookmark(ByVal strBookmark As String)
            mstrBookmark.Add(strBookmark)
        End Sub
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
        ''' <summary>
        ''' The field whose change starts a new group.
        ''' </summary>
        Public DataField As String = ""
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class Field
        Public Name As String
        Public Value As Object
    End Class

    Public Class FieldCollection
        Private ReadOnly mdicField As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(ByVal strName As String)
            mdicField(strName) = New Field With {.Name = strName}
        End Sub

        Default Public ReadOnly Property Item(ByVal strName As String) As Field
            Get
                Return mdicField(strName)
            End Get
        End Property

        Friend Function fncValues() As Dictionary(Of String, Object)
            Dim dic As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each fld As Field In mdicField.Values
                dic(fld.Name) = fld.Value
            Next
            Return dic
        End Function
    End Class

    Public Class SectionCollection
        Inherits List(Of Section)

        Default Public Overloads ReadOnly Property Item(ByVal strName As String) As Section
            Get
                Return Me.Find(Function(sec) sec.Name = strName)
            End Get
        End Property
    End Class

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean = True
        End Class

        Public Event DataInitialize As EventHandler
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Sections As New SectionCollection
        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Global.DataDynamics.ActiveReports.Document.Document
        ''' <summary>
        ''' Page size and margins, in inches (A4 landscape unless the layout says otherwise).
        ''' </summary>
        Public PageWidth As Single = 11.69
        Public PageHeight As Single = 8.27
        Public Margin As Single = 0.3

        '---------------------------------------------------------------------------------------
        '//レイアウト読込（埋め込みリソース）
        '---------------------------------------------------------------------------------------
        Public Sub LoadLayout(ByVal typReport As Type, ByVal strResource As String)
            Dim xml As New XmlDocument
            Using stm As IO.Stream = typReport.Assembly.GetManifestResourceStream(strResource)
                xml.Load(stm)
            End Using
            subSetFields(Me, xml.DocumentElement)
            For Each xmlSec As XmlElement In xml.DocumentElement.SelectNodes("Section")
                Dim sec As Section = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xmlSec.GetAttribute("Type"))), Section)
                subSetFields(sec, xmlSec)
                For Each xmlCtl As XmlElement In xmlSec.ChildNodes.OfType(Of XmlElement)()
                    Dim ctl As ARControl = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xmlCtl.Name)), ARControl)
                    subSetFields(ctl, xmlCtl)
                    If TypeOf ctl Is Label AndAlso (xmlCtl.HasAttribute("FontSize") OrElse xmlCtl.HasAttribute("FontBold")) Then
                        CType(ctl, Label).Font = New Font(C_FONT, If(xmlCtl.HasAttribute("FontSize"), CSng(Val(xmlCtl.GetAttribute("FontSize"))), 9.75!),
                                                          If(xmlCtl.GetAttribute("FontBold") = "True", FontStyle.Bold, FontStyle.Regular))
                    End If
                    sec.Controls.Add(ctl)
                Next
                Sections.Add(sec)
            Next
        End Sub

        ''' <summary>
        ''' Sets each public field whose name an attribute gives.
        ''' </summary>
        Private Shared Sub subSetFields(ByVal obj As Object, ByVal xmlNode As XmlElement)
            For Each xmlAttr As XmlAttribute In xmlNode.Attributes
                Dim fld As Reflection.FieldInfo = obj.GetType().GetField(xmlAttr.Name)
                If fld Is Nothing Then Continue For
                If fld.FieldType.IsEnum Then
                    fld.SetValue(obj, [Enum].Parse(fld.FieldType, xmlAttr.Value))
                ElseIf fld.FieldType Is GetType(Single) Then
                    fld.SetValue(obj, CSng(Val(xmlAttr.Value)))
                Else
                    fld.SetValue(obj, Convert.ChangeType(xmlAttr.Value, fld.FieldType, Globalization.CultureInfo.InvariantCulture))
                End If
            Next
        End Sub

        '---------------------------------------------------------------------------------------
        '//レポート実行
        '---------------------------------------------------------------------------------------
        Public Sub Run()
            ' Only the first GroupHeader and GroupFooter are used, so a layout with nested groups
            ' gets a single level of grouping here, whereas ActiveReports handles each header and
            ' footer pair as its own group.
            Dim secGH As GroupHeader = Sections.OfType(Of GroupHeader)().FirstOrDefault
            Dim secGF As GroupFooter = Sections.OfType(Of GroupFooter)().FirstOrDefault
            Dim secDetail As Detail = Sections.OfType(Of Detail)().FirstOrDefault
            Dim objKey As Object = Nothing
            Dim blnFirst As Boolean = True
            Dim dicLast As Dictionary(Of String, Object) = Nothing
            Dim dicTotal As New Dictionary(Of TextBox, Decimal)

            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Document.Pages.Clear()
            Dim writer As New PageWriter(Me)

            Do
                Dim eArgs As New FetchEventArgs
                RaiseEvent FetchData(Me, eArgs)
                If eArgs.EOF Then Exit Do
                Dim dicNow As Dictionary(Of String, Object) = Fields.fncValues()

                If secGH IsNot Nothing Then
                    Dim objNewKey As Object = dicNow(secGH.DataField)
                    If blnFirst OrElse Not Object.Equals(objNewKey, objKey) Then
                        If Not blnFirst AndAlso secGF IsNot Nothing Then writer.subWrite(secGF, dicLast, dicTotal)
                        dicTotal.Clear()
                        writer.subWrite(secGH, dicNow, Nothing)
                        objKey = objNewKey
                    End If
                End If
                blnFirst = False

                If secGF IsNot Nothing Then
                    For Each txt As TextBox In secGF.Controls.OfType(Of TextBox)()
                        ' Only SubTotal is totalled, and always as a sum. ActiveReports also
                        ' offers GrandTotal and PageTotal and summary functions such as Count or
                        ' Avg, which this stub ignores, so such a box just shows its field's plain
                        ' value.
                        If txt.SummaryType = "SubTotal" AndAlso dicNow.ContainsKey(txt.DataField) Then
                            Dim decValue As Decimal = 0
                            Decimal.TryParse(CStr(If(dicNow(txt.DataField), "")).Replace(",", ""), decValue)
                            dicTotal(txt) = If(dicTotal.ContainsKey(txt), dicTotal(txt), 0) + decValue
                        End If
                    Next
                End If

                subBind(secDetail, dicNow)
                ' Format is raised for the detail section only. In ActiveReports every section
                ' raises its own Format event, so handlers on headers or footers never run in this
                ' stub.
                secDetail.subFormat()
                writer.subWrite(secDetail, dicNow, Nothing)
                dicLast = dicNow
            Loop
            If Not blnFirst AndAlso secGF IsNot Nothing Then writer.subWrite(secGF, dicLast, dicTotal)
            writer.subEnd()
        End Sub

        ''' <summary>
        ''' Fills each bound text box and label from the record.
        ''' </summary>
        Friend Shared Sub subBind(ByVal sec As Section, ByVal dicValue As Dictionary(Of String, Object))
            For Each lbl As Label In sec.Controls.OfType(Of Label)()
                If lbl.DataField <> "" AndAlso dicValue.ContainsKey(lbl.DataField) Then
                    lbl.Text = If(dicValue(lbl.DataField) Is Nothing OrElse IsDBNull(dicValue(lbl.DataField)), "", dicValue(lbl.DataField).ToString)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Lays sections out on pages, top to bottom, starting a new page when one is full.
        ''' </summary>
        Private Class PageWriter
            Private ReadOnly mRpt As ActiveReport
            Private mPage As Page
            Private msngY As Single
            Private ReadOnly mlstTotalPage As New List(Of PageItem)
            Private mdicPageHeader As Dictionary(Of String, Object)

            Public Sub New(ByVal rpt As ActiveReport)
                mRpt = rpt
            End Sub

            Private Function fncSection(Of T As Section)() As T
                Return mRpt.Sections.OfType(Of T)().FirstOrDefault
            End Function

            Private ReadOnly Property msngBottom As Single
                Get
                    Dim secPF As PageFooter = fncSection(Of PageFooter)()
                    Return mRpt.PageHeight - mRpt.Margin - If(secPF Is Nothing, 0, secPF.Height)
                End Get
            End Property

            Private Sub subNewPage()
                subEndPage()
                mPage = New Page With {.Width = mRpt.PageWidth, .Height = mRpt.PageHeight}
                mRpt.Document.Pages.Add(mPage)
                msngY = mRpt.Margin
                Dim secPH As PageHeader = fncSection(Of PageHeader)()
                If secPH IsNot Nothing Then
                    If mdicPageHeader Is Nothing Then mdicPageHeader = mRpt.Fields.fncValues()
                    subBind(secPH, mdicPageHeader)
                    subPlace(secPH)
                End If
            End Sub

            Private Sub subEndPage()
                If mPage Is Nothing Then Exit Sub
                Dim secPF As PageFooter = fncSection(Of PageFooter)()
                If secPF IsNot Nothing Then
                    msngY = msngBottom
                    subPlace(secPF)
                End If
            End Sub

            Public Sub subWrite(ByVal sec As Section, ByVal dicValue As Dictionary(Of String, Object), ByVal dicTotal As Dictionary(Of TextBox, Decimal))
                If mPage Is Nothing OrElse msngY + sec.Height > msngBottom Then subNewPage()
                If dicValue IsNot Nothing AndAlso Not TypeOf sec Is Detail Then subBind(sec, dicValue)
                If dicTotal IsNot Nothing Then
                    For Each txt As TextBox In sec.Controls.OfType(Of TextBox)()
                        If txt.SummaryType = "SubTotal" Then
                            txt.Text = Format(If(dicTotal.ContainsKey(txt), dicTotal(txt), 0D), If(txt.OutputFormat = "", "0", txt.OutputFormat))
                        End If
                    Next
                End If
                mPage.Bookmarks.AddRange(sec.mstrBookmark)
                sec.mstrBookmark.Clear()
                subPlace(sec)
            End Sub

            ''' <summary>
            ''' Puts the section's visible controls on the page at the current height.
            ''' </summary>
            Private Sub subPlace(ByVal sec As Section)
                For Each ctl As ARControl In sec.Controls
                    If Not ctl.Visible Then Continue For
                    If TypeOf ctl Is Line Then
                        Dim lin As Line = CType(ctl, Line)
                        mPage.Items.Add(New PageItem With {.IsLine = True, .X1 = lin.X1, .Y1 = msngY + lin.Y1, .X2 = lin.X2, .Y2 = msngY + lin.Y2, .Weight = lin.LineWeight})
                    Else
                        Dim lbl As Label = CType(ctl, Label)
                        Dim itm As New PageItem With {.Text = lbl.Text, .Font = lbl.Font, .Alignment = lbl.Alignment,
                                                      .Bounds = New RectangleF(lbl.Left, msngY + lbl.Top, lbl.Width, lbl.Height)}
                        Dim txt As TextBox = TryCast(ctl, TextBox)
                        If txt IsNot Nothing AndAlso txt.SummaryType = "PageCount" Then
                            itm.Text = CStr(mRpt.Document.Pages.Count)
                            If txt.SummaryRunning = SummaryRunning.All Then mlstTotalPage.Add(itm)
                        End If
                        mPage.Items.Add(itm)
                    End If
                Next
                ' Each section takes exactly its layout Height. Unlike ActiveReports, there is no
                ' CanGrow or CanShrink here, so long text is not given more room.
                msngY += sec.Height
            End Sub

            Public Sub subEnd()
                If mPage Is Nothing Then subNewPage()
                subEndPage()
                For Each itm As PageItem In mlstTotalPage
                    itm.Text = CStr(mRpt.Document.Pages.Count)
                Next
            End Sub
        End Class
    End Class

    Friend Module modFont
        ''' <summary>
        ''' The font family that the pages are drawn in, one that holds Japanese glyphs.
        ''' </summary>
        Friend Const C_FONT As String = "IPAGothic"
    End Module

End Namespace
