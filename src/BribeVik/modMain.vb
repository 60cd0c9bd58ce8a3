Namespace BribeVik
''' <summary>
''' Checks the partner and document type from the command line through clsdb, then fills one row per
''' requested document with a key from Generate_Key and the Gen_MELNOTOR value derived from that key
''' and the employee number. The table, in a DataSet, goes to frmReport, which runs as the
''' application's window until closed.
''' </summary>
Module modMain
    ''' <summary>
    ''' App.exe Mitarbeiternr Partnernr Dokumenttypnr Anzahl: numbers Anzahl documents, makes a
    ''' barcode label for each and shows them in the report window.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        Dim db As New clsdb
        ' Too few arguments is no failure: the usage and employee list are printed and 0 returned,
        ' while an unknown partner or document type returns 1.
        If args.Length < 4 Then
            Console.WriteLine("Aufruf: App.exe <Mitarbeiternr> <Partnernr> <Dokumenttypnr> <Anzahl>")
            Console.WriteLine("Aktive Mitarbeiter (Mitarbeiternr, Name):")
            For Each rowMitarbeiter As DataRow In db.Get_Mitarbieter().Rows
                Console.WriteLine(rowMitarbeiter("mitarbeiternr").ToString & vbTab & rowMitarbeiter("Mitarbeiter").ToString)
            Next
            Return 0
        End If

        If Not db.CheckPartner(args(1)) Then
            Console.WriteLine("Partner " & args(1) & " nicht gefunden.")
            Return 1
        End If
        If Not db.CheckDokumenttyp(args(2)) Then
            Console.WriteLine("Dokumenttyp " & args(2) & " nicht gefunden oder nicht aktiv.")
            Return 1
        End If

        Dim dtDokumente As New DataTable("Dokumente")
        dtDokumente.Columns.Add("partnernr")
        dtDokumente.Columns.Add("dokumenttypnr")
        dtDokumente.Columns.Add("dokumentid")
        dtDokumente.Columns.Add("melnotor")
        ' With Anzahl 0 or less no row is added and args(0) is never converted, so a non-numeric
        ' employee number throws only once a row is made.
        For i As Integer = 1 To CInt(args(3))
            Dim Dokumentid As String = db.Generate_Key()
            ' Values are placed by position, in the order the columns were added above.
            dtDokumente.Rows.Add(args(1), args(2), Dokumentid, db.Gen_MELNOTOR(Dokumentid, CInt(args(0))))
        Next
        Dim dsDokumente As New DataSet
        dsDokumente.Tables.Add(dtDokumente)

        Dim frm As New frmReport
        frm.DS = dsDokumente
        Application.Run(frm)
        Return 0
    End Function
End Module
End Namespace
