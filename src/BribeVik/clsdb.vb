' Serves a document-handling program's database needs: it lists active employees, checks partner
' and document-type numbers, and builds document and barcode numbers that end in a check digit.
' Each lookup clears the shared dsDaten and replaces daDaten, so a returned table belongs to the
' latest call and is emptied by the next call on the same instance. Both key builders draw the
' next number from a key table through the shared conn, and both constructors give conn the same
' connection string as the property.
Namespace BribeVik
Public Class clsdb
    Private _ConnectionString As String
    Property Connectionstring() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    Public dsDaten As New DataSet
    Public daDaten As SqlClient.SqlDataAdapter
    Private conn As New edokadb.clsConnectionProvider

    Sub New()
        Connectionstring = My.Settings.ConnectionString
        conn.sConnectionString = My.Settings.ConnectionString
    End Sub
    Sub New(ByVal Connectionstring As String)
        Me.Connectionstring = Connectionstring
        conn.sConnectionString = Connectionstring
    End Sub
    Public Function Get_Mitarbieter() As DataTable
        dsDaten.Tables.Clear()
        daDaten = New SqlClient.SqlDataAdapter("Select mitarbeiternr, name+' ' + vorname+', '+tgnummer as Mitarbeiter from mitarbeiter where aktiv=1 order by name,vorname", Connectionstring)
        daDaten.Fill(dsDaten, "Mitarbeiter")
        ' After Clear the fill leaves exactly one table, so Tables(0) is the employee list, with
        ' name, first name and tgnummer joined into one column.
        Get_Mitarbieter = dsDaten.Tables(0)
    End Function
    Public Function CheckPartner(ByVal Partnernr As String) As Boolean
        Dim temp As String = Nothing
        Try
            ' Get_Num_Value runs first so that temp already holds the input without separators
            ' when the exception filter tests it.
            temp = Get_Num_Value(Partnernr)
            dsDaten.Tables.Clear()
            daDaten = New SqlClient.SqlDataAdapter("Select count(*) from partner where nrpar00=@nr", Connectionstring)
            daDaten.SelectCommand.Parameters.AddWithValue("@nr", temp)
            daDaten.Fill(dsDaten, "Partner")
            ' count(*) yields one row, so the zero-row branch only guards against an empty result;
            ' any positive count means at least one match.
            If dsDaten.Tables(0).Rows.Count = 0 OrElse CInt(dsDaten.Tables(0).Rows(0)(0)) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception When Not IsNumeric(temp)
            ' An input that is no number counts as not found; any other error, such as an
            ' unreachable database, goes to the caller.
            Return False
        End Try
    End Function
    Public Function CheckDokumenttyp(ByVal Dokumenttypnr As String) As Boolean
        Dim temp As String = Nothing
        Try
            temp = Get_Num_Value(Dokumenttypnr)
            dsDaten.Tables.Clear()
            daDaten = New SqlClient.SqlDataAdapter("Select count(*) from Dokumenttyp where aktiv=1 and dokumenttypnr=@nr", Connectionstring)
            daDaten.SelectCommand.Parameters.AddWithValue("@nr", temp)
            daDaten.Fill(dsDaten, "Dokumenttyp")
            If dsDaten.Tables(0).Rows.Count = 0 OrElse CInt(dsDaten.Tables(0).Rows(0)(0)) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception When Not IsNumeric(temp)
            ' An input that is no number counts as not found; any other error, such as an
            ' unreachable database, goes to the caller.
            Return False
        End Try
    End Function
    Public Function Get_Num_Value(ByVal sin As String) As String
        Dim temp As String
        ' Only dots and dashes are dropped, so "12.345-6" becomes "123456", while spaces or
        ' letters stay and reach the query unchanged.
        temp = sin.Replace(".", "")
        temp = temp.Replace("-", "")
        Return temp
    End Function
    Public Function Generate_Key() As String

        ' SUCHEN NÄCHSTE DOKUMENTENNUMMER
        Dim oKey As New edokadb.clsMyKey_Tabelle
        oKey.cpMainConnectionProvider = conn
        conn.OpenConnection()
        Dim LastKey As Long
        Try
            LastKey = oKey.get_dbkey("dokument")
        Catch
            ' The connection is closed with False and the original exception is rethrown; the call
            ' with True runs only after the key was read.
            conn.CloseConnection(False)
            Throw
        End Try
        conn.CloseConnection(True)

        ' ZUSAMMENSETZEN DOKUMENTENNUMMER
        Const n As Integer = 15  ' Anzahl Stellen
        Dim strKey As String = "OFFEDK000" ' Mandant etc.

        ' Str puts a leading space before non-negative numbers, so " 2024" is trimmed to "2024".
        Dim strTemp As String = Str(Year(Now()))
        While Left$(strTemp, 1) = " "
            strTemp = Right$(strTemp, Len(strTemp) - 1)
        End While
        strKey = strKey & strTemp

        strTemp = Str(LastKey)
        While Left$(strTemp, 1) = " "
            strTemp = Right$(strTemp, Len(strTemp) - 1)
        End While

        ' Pads the counter to n - 7 = 8 digits. For 2024 and key 42 the key becomes
        ' "OFFEDK0002024" followed by "00000042", and its last 15 characters, "000202400000042",
        ' feed the check digit.
        While Len(strTemp) < (n - 7)
            strTemp = "0" & strTemp
        End While

        strKey = strKey & strTemp

        strTemp = Pruefziffer(Right$(strKey, 15))
        While Left$(strTemp, 1) = " "
            strTemp = Right$(strTemp, Len(strTemp) - 1)
        End While

        strKey = strKey & strTemp

        Return strKey
    End Function
    Public Function Pruefziffer(ByVal zahl As String) As String

        ' Prüfziffer berechnen

        Dim Prüf(0 To 9, 0 To 9) As Integer
        Dim Minuend(0 To 9) As Integer
        Dim kurve As String
        ' Row k of Prüf is this sequence rotated left by k places, so Prüf(k, i) equals the
        ' sequence entry at (i + k) mod 10.
        kurve = "0,9,4,6,8,2,7,1,3,5"
        Dim line As String = kurve
        Dim [char] As String
        Dim k, i As Long
        For k = 0 To 9
            For i = 0 To 9
                Prüf(k, i) = Mid(line, i * 2 + 1, 1)
            Next i
            [char] = Left(kurve, 1)
            kurve = Right(kurve, Len(kurve) - 2)
            kurve = kurve + "," + [char]
            line = kurve
        Next k

        ' Minuenden
        Minuend(0) = 0
        ' Minuend(s) is (10 - s) mod 10, the digit that brings the final state back to zero.
        Minuend(1) = 9
        Minuend(2) = 8
        Minuend(3) = 7
        Minuend(4) = 6
        Minuend(5) = 5
        Minuend(6) = 4
        Minuend(7) = 3
        Minuend(8) = 2
        Minuend(9) = 1

        Dim pos, erg As Integer
        Dim sum As Integer = 0
        ' Each digit moves the state to Prüf(digit, state). For "12": 0 becomes 9 after 1, then
        ' Prüf(2, 9) = 9, and Minuend(9) = 1. Non-digits count as 0 through Val.
        For pos = 1 To Len(zahl)
            erg = Val(Mid(zahl, pos, 1))

            sum = Prüf(erg, sum)
        Next

        ' Str returns the digit with a leading space, such as " 1", which is why both callers trim
        ' it.
        Return (Str(Minuend(sum)))
    End Function
    Public Function Gen_MELNOTOR(ByVal Dokumentid As String, ByVal mitarbeiternr As Integer) As String
        Dim oBarcodeetikette As New edokadb.clsBarcodeetikette
        oBarcodeetikette.cpMainConnectionProvider = conn
        Dim bcknr As Long
        Dim oKey As New edokadb.clsMyKey_Tabelle
        oKey.cpMainConnectionProvider = conn

        Dim LastKey As Long = oKey.get_dbkey("barcodeetikette")

        Dim tempstr As String = LTrim(LastKey)
        While Len(tempstr) < 7
            tempstr = "0" & tempstr
        End While
        ' Only the last two year digits are kept. For 2024 and key 42 the string "24" followed by
        ' "0000042" gets its check digit appended, giving ten digits.
        Dim stryear As String = LTrim(Str(Year(Now())))
        stryear = Right(stryear, 2)
        tempstr = stryear & tempstr
        tempstr = tempstr & LTrim(Pruefziffer(tempstr))
        ' The ten digits exceed 2147483647 from 2022 on, so they are carried as a 64-bit number.
        bcknr = CLng(tempstr)
        oBarcodeetikette.iBarcodenr = New SqlTypes.SqlInt64(bcknr)
        oBarcodeetikette.sDokumentid = New SqlTypes.SqlString(Dokumentid)
        oBarcodeetikette.bAktiv = New SqlTypes.SqlBoolean(True)
        oBarcodeetikette.daErstellt_am = New SqlTypes.SqlDateTime(Now)
        oBarcodeetikette.daMutiert_am = New SqlTypes.SqlDateTime(Now)
        oBarcodeetikette.iMandantnr = New SqlTypes.SqlInt32(1)
        oBarcodeetikette.iMutierer = New SqlTypes.SqlInt32(mitarbeiternr)
        conn.OpenConnection()
        Try
            oBarcodeetikette.Insert()
        Catch
            conn.CloseConnection(False)
            Throw
        End Try
        conn.CloseConnection(True)
        ' The text is returned rather than bcknr, so a year prefix that starts with zero keeps its
        ' leading zero.
        Gen_MELNOTOR = tempstr

    End Function

End Class
End Namespace
