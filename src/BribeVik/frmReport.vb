' Shows FastReport reports built from the DataSet assigned to DS, which must be set before either
' toolbar button is clicked. The buttons pick report 1 or 2, and the text of ToolStripLabel2
' decides whether Show_Report opens the designer or prepares the report into previewControl1.
' Show_Report copies the first table, adds a Bar25 column that Bar25I fills from each row's
' melnotor value, then loads the matching .frx file and registers the data.
Imports System.Windows.Forms
Imports FastReport
Imports FastReport.Data
Imports FastReport.Export

Namespace BribeVik
Public Class frmReport
    Private _ds As DataSet
    Private ReportDir As String
    ''' <summary>
    ''' Working values that Bar25I overwrites on every call instead of keeping them in locals.
    ''' </summary>
    Private BarTextOut As String
    Private BarTextIn As String
    Private DoCheckSum As Integer
    Private TempString As String
    Private CharValue As Long
    Private II As Integer
    Private Sum As Long

    Private CheckSum As Integer
    Public Property DS As DataSet
        Get
            Return _ds
        End Get
        Set(ByVal _Input As DataSet)
            _ds = _Input
        End Set
    End Property

    Private Sub frmReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        If ToolStripLabel2.Text = "Design" Then
            Show_Report(1, True)
        Else
            Show_Report(1, False)
        End If
    End Sub

    Private Sub ToolStripLabel2_Click(sender As Object, e As EventArgs) Handles ToolStripLabel2.Click
        ' Clicking the label flips its text, and both button handlers read that text as the mode.
        If ToolStripLabel2.Text = "Vorschau" Then
            ToolStripLabel2.Text = "Design"
        Else
            ToolStripLabel2.Text = "Vorschau"
        End If
    End Sub
    ''' <summary>
    ''' When Vorschau is True, the report designer opens; when it is False, the report is prepared
    ''' and shown in previewControl1. DS must hold a first table with a "melnotor" column.
    ''' </summary>
    Public Sub Show_Report(Typ As Integer, Vorschau As Boolean)
        Dim dsReport As DataSet = New DataSet
        ' Copy() duplicates structure and rows, so the added Bar25 column never changes DS, and
        ' the copy can join a new DataSet, which a table that already belongs to one cannot.
        dsReport.Tables.Add(DS.Tables(0).Copy())
        dsReport.Tables(0).Columns.Add("Bar25")


        For Each rowReport As DataRow In dsReport.Tables(0).Rows
            rowReport("Bar25") = Bar25I(rowReport("melnotor").ToString)
        Next

        ReportDir = Application.StartupPath & "\Report"
        Dim ReportName = ""
        ' Any Typ other than 1 or 2 leaves the name empty, so Load fails and the catch falls back
        ' to empty.frx, as it does for a missing or unreadable file.
        If Typ = 1 Then
            ReportName = "Report1.frx"
        End If
        If Typ = 2 Then ReportName = "Report2.frx"
        Dim oReport As Report = New Report()
        Try
            oReport.Load(ReportDir & "\" & ReportName)
        Catch
            oReport.Load(ReportDir & "\empty.frx")
        End Try
        If Typ = 1 Then oReport.SetParameterValue("Deckblatt-Titel", ToolStripTextBox2.Text)


        oReport.Preview = previewControl1
        oReport.RegisterData(dsReport)
        oReport.GetDataSource(dsReport.Tables(0).TableName).Enabled = True
        If Vorschau = True Then
            oReport.Design()
        Else
            oReport.Prepare()
            oReport.ShowPrepared()
        End If
    End Sub
    ''' <summary>
    ''' Keeps the characters IsNumeric accepts, pads them to an even count, and turns each digit
    ''' pair into one character: "12345" becomes 01, 23, 45, which gives codes 34, 56, 78 and the
    ''' result "{"8N} ".
    ''' </summary>
    Public Function Bar25I(ByVal BarTextIn As String) As String
        BarTextOut = ""

        BarTextIn = RTrim(LTrim(BarTextIn))
        TempString = ""
        For II = 1 To Len(BarTextIn)
            If IsNumeric(Mid(BarTextIn, II, 1)) = True Then
                TempString = TempString + Mid(BarTextIn, II, 1)
            End If
        Next

        If Len(TempString) Mod 2 = 1 Then
            TempString = "0" + TempString
        End If

        For II = 1 To Len(TempString) Step 2
            CharValue = Mid$(TempString, II, 2)
            ' Pairs 00 to 89 map to codes 33 to 122, while 90 to 99 jump to 161 to 170, whose
            ' glyphs Chr takes from the system ANSI code page.
            If CharValue < 90 Then
                BarTextOut = BarTextOut & Chr(CharValue + 33)
            Else
                BarTextOut = BarTextOut & Chr(CharValue + 71)
            End If
        Next

        ' Empty input, or input with no digits, yields "{} ".
        Return "{" & BarTextOut & "} "

    End Function

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        If ToolStripLabel2.Text = "Design" Then
            Show_Report(2, True)
        Else
            Show_Report(2, False)
        End If
    End Sub
End Class
End Namespace
