Imports System.Diagnostics

''' <summary>
''' App.exe run as the README starts it.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Runs the program under mono from the test output folder, with standard output captured for
    ''' the assertions.
    ''' </summary>
    Private Shared Function StartApp(ByVal sArguments As String) As Process
        Dim psi As New ProcessStartInfo("mono", "App.exe " & sArguments) With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False, .RedirectStandardOutput = True}
        Return Process.Start(psi)
    End Function

    ''' <summary>
    ''' Runs App.exe to its end; returns its exit code and what it printed.
    ''' </summary>
    Private Shared Function RunApp(ByVal sArguments As String, ByRef sOutput As String) As Integer
        Dim app As Process = StartApp(sArguments)
        ' Output is read to its end before waiting, so a full output pipe cannot block the child
        ' while the test waits for it to exit.
        sOutput = app.StandardOutput.ReadToEnd()
        app.WaitForExit()
        Return app.ExitCode
    End Function

    ''' <summary>
    ''' Counts every label row in the database, so a rise in the count shows new labels were
    ''' written.
    ''' </summary>
    Private Shared Function Etiketten() As Integer
        Return New clsBarcodeetikette With {.sConnectionString = New clsdb().Connectionstring}.SelectAll().Rows.Count
    End Function

    <Fact>
    Public Sub WithoutArguments_PrintsTheUsageAndTheActiveEmployees()
        Dim sOutput As String = Nothing
        Assert.Equal(0, RunApp("", sOutput))
        Assert.Contains("Aufruf: App.exe <Mitarbeiternr> <Partnernr> <Dokumenttypnr> <Anzahl>", sOutput)
        ' Each active employee is printed as its number, a tab and the name.
        Assert.Contains("1" & vbTab & "Muster Hans, TG0001", sOutput)
        Assert.DoesNotContain("Frueher", sOutput)
    End Sub

    <Fact>
    Public Sub UnknownPartner_EndsWithAnError()
        Dim sOutput As String = Nothing
        ' An unknown partner ends the program with exit code 1 and a message naming the partner.
        Assert.Equal(1, RunApp("1 999999 10 1", sOutput))
        Assert.Contains("Partner 999999 nicht gefunden", sOutput)
    End Sub

    <Fact>
    Public Sub WithArguments_MakesTheLabelsAndOpensTheReportWindow()
        Dim iBefore As Integer = Etiketten()
        ' The partner is given with dots and hyphens, and the last argument asks for two labels.
        Dim app As Process = StartApp("2 12.345-6 10 2")
        Dim swWait As Stopwatch = Stopwatch.StartNew()
        ' Polls the database for up to 60 seconds because the program keeps running after writing
        ' its labels.
        While Etiketten() < iBefore + 2 AndAlso swWait.Elapsed.TotalSeconds < 60
            Threading.Thread.Sleep(500)
        End While
        ' The report window keeps the program running.
        Threading.Thread.Sleep(2000)
        Dim bRunning As Boolean = Not app.HasExited
        If bRunning Then app.Kill()
        ' Exactly two new labels must appear, not one per row more or fewer.
        Assert.Equal(iBefore + 2, Etiketten())
        Assert.True(bRunning)
    End Sub
End Class
