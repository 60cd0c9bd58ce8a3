' Stand-in for the FastReport report engine, which no registry here serves. It does what frmReport
' asks of it: loads a .frx layout, fills its text objects from the registered tables and
' parameters, shows the prepared pages in a PreviewControl and opens a plain designer window.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports FastReport.Preview

Namespace FastReport

    ''' <summary>
    ''' A registered table. Data bands that name it print once for each of its rows while it is
    ''' Enabled.
    ''' </summary>
    Public Class DataSourceBase
        Public Property Enabled As Boolean
        Friend Table As DataTable
    End Class

    Public Class Report
        ''' .frx sizes are in pixels of 1/96 inch, page sizes and margins in millimetres.
        Private Const PixelsPerMillimeter As Single = 96 / 25.4F

        Private m_xLayout As XElement
        Private m_sFileName As String
        Private ReadOnly m_Parameters As New Dictionary(Of String, Object)
        Private ReadOnly m_DataSources As New Dictionary(Of String, DataSourceBase)
        Private ReadOnly m_PreparedPages As New List(Of PreparedPage)

        Public Property Preview As PreviewControl

        ''' <summary>
        ''' Reads a .frx layout. A missing file, or one whose root is not a Report, throws.
        ''' </summary>
        Public Sub Load(ByVal sFileName As String)
            Dim xLayout As XElement = XElement.Parse(IO.File.ReadAllText(sFileName))
            If xLayout.Name.LocalName <> "Report" Then
                Throw New FormatException(sFileName & " is no report layout.")
            End If
            m_xLayout = xLayout
            m_sFileName = sFileName
        End Sub

        Public Sub SetParameterValue(ByVal sName As String, ByVal oValue As Object)
            m_Parameters(sName) = oValue
        End Sub

        ''' <summary>
        ''' Registers each table of the DataSet as a data source under its table name.
        ''' </summary>
        Public Sub RegisterData(ByVal dsData As DataSet)
            For Each dtData As DataTable In dsData.Tables
                m_DataSources(dtData.TableName) = New DataSourceBase With {.Table = dtData}
            Next
        End Sub

        Public Function GetDataSource(ByVal sName As String) As DataSourceBase
            Return m_DataSources(sName)
        End Function

        ''' <summary>
        ''' Lays out the bands of each page from top to bottom: a data band once for each row of
        ''' its enabled data source, any other band once. A band that does not fit below the last
        ''' one starts a new page.
        ''' </summary>
        Public Sub Prepare()
            m_PreparedPages.Clear()
            For Each xPage As XElement In m_xLayout.Elements("ReportPage")
                Dim szPaper As New SizeF(Number(xPage, "PaperWidth", 210) * PixelsPerMillimeter, Number(xPage, "PaperHeight", 297) * PixelsPerMillimeter)
                Dim fLeft As Single = Number(xPage, "LeftMargin", 10) * PixelsPerMillimeter
                Dim fTopMargin As Single = Number(xPage, "TopMargin", 10) * PixelsPerMillimeter
                Dim fBottom As Single = szPaper.Height - Number(xPage, "BottomMargin", 10) * PixelsPerMillimeter
                Dim page As New PreparedPage With {.Size = szPaper}
                m_PreparedPages.Add(page)
                Dim fTop As Single = fTopMargin

                For Each xBand As XElement In xPage.Elements().Where(Function(x) x.Name.LocalName.EndsWith("Band"))
                    Dim rows As IEnumerable(Of DataRow) = {Nothing}
                    If xBand.Name.LocalName = "DataBand" Then
                        Dim source As DataSourceBase = Nothing
                        m_DataSources.TryGetValue(If(xBand.@DataSource, ""), source)
                        rows = If(source IsNot Nothing AndAlso source.Enabled, source.Table.Rows.Cast(Of DataRow)(), New DataRow() {})
                    End If
                    Dim fHeight As Single = Number(xBand, "Height", 0)
                    For Each row As DataRow In rows
                        If fTop + fHeight > fBottom AndAlso fTop > fTopMargin Then
                            page = New PreparedPage With {.Size = szPaper}
                            m_PreparedPages.Add(page)
                            fTop = fTopMargin
                        End If
                        For Each xText As XElement In xBand.Elements("TextObject")
                            page.Texts.Add(New PreparedText With {
                                .Bounds = New RectangleF(fLeft + Number(xText, "Left", 0), fTop + Number(xText, "Top", 0), Number(xText, "Width", 0), Number(xText, "Height", 0)),
                                .Text = Expand(If(xText.@Text, ""), row),
                                .Font = CType(TypeDescriptor.GetConverter(GetType(Font)).ConvertFromInvariantString(If(xText.@Font, "Arial, 10pt")), Font)})
                        Next
                        fTop += fHeight
                    Next
                Next
            Next
        End Sub

        Public Sub ShowPrepared()
            Preview.ShowPages(m_PreparedPages)
        End Sub

        ''' <summary>
        ''' Opens a plain designer window that lists the loaded layout's bands and text objects with
        ''' their expressions.
        ''' </summary>
        Public Sub Design()
            Dim sbLayout As New Text.StringBuilder
            For Each xBand As XElement In m_xLayout.Descendants().Where(Function(x) x.Name.LocalName.EndsWith("Band"))
                sbLayout.AppendLine(xBand.Name.LocalName & " " & xBand.@Name & If(xBand.@DataSource Is Nothing, "", " (" & xBand.@DataSource & ")"))
                For Each xText As XElement In xBand.Elements("TextObject")
                    sbLayout.AppendLine("    " & xText.@Name & ": " & xText.@Text)
                Next
            Next
            Dim frmDesigner As New Form With {.Text = "Designer - " & m_sFileName, .Size = New Size(600, 400)}
            frmDesigner.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                                                       .Dock = DockStyle.Fill, .Text = sbLayout.ToString})
            frmDesigner.Show()
        End Sub

        ''' <summary>
        ''' Replaces each [Parameter] and [Table.Column] in a text with its value; the columns are
        ''' those of the row the band prints.
        ''' </summary>
        Private Function Expand(ByVal sText As String, ByVal row As DataRow) As String
            Return Regex.Replace(sText, "\[([^\[\]]+)\]",
                Function(m As Match)
                    Dim sExpression As String = m.Groups(1).Value
                    If m_Parameters.ContainsKey(sExpression) Then Return Convert.ToString(m_Parameters(sExpression))
                    If row IsNot Nothing AndAlso sExpression.StartsWith(row.Table.TableName & ".") Then
                        Return Convert.ToString(row(sExpression.Substring(row.Table.TableName.Length + 1)))
                    End If
                    Return ""
                End Function)
        End Function

        Private Shared Function Number(ByVal xElement As XElement, ByVal sAttribute As String, ByVal fDefault As Single) As Single
            Dim xValue As XAttribute = xElement.Attribute(sAttribute)
            Return If(xValue Is Nothing, fDefault, Single.Parse(xValue.Value, Globalization.CultureInfo.InvariantCulture))
        End Function
    End Class
End Namespace
