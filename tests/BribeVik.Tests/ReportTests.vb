Imports FastReport.Preview

''' <summary>
''' The report window as a user works it: the tool strip's items are clicked, the preview read.
''' </summary>
Public Class ReportTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own form, which Dispose
    ''' closes.
    ''' </summary>
    Private ReadOnly frm As New frmReport
    Private ReadOnly tsTools As ToolStrip

    Public Sub New()
        ' The table name and its two columns are what the report layouts bind to, for example
        ' [Dokumente.Bar25]-style fields under Dokumente.
        Dim dtDokumente As New DataTable("Dokumente")
        dtDokumente.Columns.Add("dokumentid")
        dtDokumente.Columns.Add("melnotor")
        dtDokumente.Rows.Add("OFFEDK0002026000000018", "2600000013")
        dtDokumente.Rows.Add("OFFEDK0002026000000026", "2600000021")
        frm.DS = New DataSet
        frm.DS.Tables.Add(dtDokumente)
        frm.Show()
        tsTools = CType(frm.Controls("ToolStrip1"), ToolStrip)
    End Sub

    ''' <summary>
    ''' Collects the text of every text object on all prepared preview pages, in page order.
    ''' </summary>
    Private Function PreparedTexts() As String()
        Dim preview As PreviewControl = CType(frm.Controls("previewControl1"), PreviewControl)
        Return preview.PreparedPages.SelectMany(Function(p) p.Texts).Select(Function(t) t.Text).ToArray()
    End Function

    <Fact>
    Public Sub Bar25I_EncodesTheKeptDigitsInPairs()
        ' Letters and spaces are dropped and the kept digits are encoded two at a time, so
        ' "12a345" gives three characters between the braces; an empty input still gives the
        ' braces and the trailing space.
        Assert.Equal("{" & Chr(34) & Chr(56) & Chr(78) & "} ", frm.Bar25I("12a345"))
        Assert.Equal("{" & Chr(34) & Chr(56) & "} ", frm.Bar25I(" 123 "))
        Assert.Equal("{" & Chr(33) & Chr(166) & "} ", frm.Bar25I("0095"))
        Assert.Equal("{} ", frm.Bar25I(""))
    End Sub

    <Fact>
    Public Sub Deckblatt_ShowsTheTitleAndABlockForEachRow()
        ' This text box supplies the cover sheet title, so it must be set before the button is
        ' clicked.
        tsTools.Items("ToolStripTextBox2").Text = "Akte Muster"
        tsTools.Items("ToolStripButton1").PerformClick()
        Dim asTexts As String() = PreparedTexts()
        Assert.Contains("Akte Muster", asTexts)
        Assert.Contains("Dokument: OFFEDK0002026000000018", asTexts)
        Assert.Contains("Etikette: 2600000021", asTexts)
        Assert.Contains(frm.Bar25I("2600000021"), asTexts)
    End Sub

    <Fact>
    Public Sub Labels_ShowTheBarcodeTextOfEachRow()
        tsTools.Items("ToolStripButton2").PerformClick()
        ' For each row in table order the label shows the encoded barcode first and then the plain
        ' number.
        Assert.Equal({frm.Bar25I("2600000013"), "2600000013", frm.Bar25I("2600000021"), "2600000021"}, PreparedTexts())
    End Sub

    <Fact>
    Public Sub DesignMode_OpensTheLayoutInTheDesigner()
        ' Clicking this label toggles between preview and design mode, and its text shows the
        ' current mode.
        Dim lblMode As ToolStripItem = tsTools.Items("ToolStripLabel2")
        lblMode.PerformClick()
        Assert.Equal("Design", lblMode.Text)
        tsTools.Items("ToolStripButton2").PerformClick()
        ' In design mode the button opens the layout in a designer window instead of filling the
        ' preview, so the preview stays empty.
        Dim frmDesigner As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text.StartsWith("Designer"))
        Assert.EndsWith("Report2.frx", frmDesigner.Text)
        Assert.Contains("[Dokumente.Bar25]", frmDesigner.Controls(0).Text)
        Assert.Empty(PreparedTexts())
        frmDesigner.Close()
        lblMode.PerformClick()
        Assert.Equal("Vorschau", lblMode.Text)
    End Sub

    <Fact>
    Public Sub Show_Report_FallsBackToEmptyForAMissingLayout()
        ' Layout 3 is expected not to exist, and the call must still give exactly one empty page
        ' instead of failing.
        frm.Show_Report(3, False)
        Dim preview As PreviewControl = CType(frm.Controls("previewControl1"), PreviewControl)
        Assert.Single(preview.PreparedPages)
        Assert.Empty(PreparedTexts())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Close()
    End Sub
End Class
