Imports System.Text.RegularExpressions

Public Class ClsdbTests
    Private ReadOnly db As New clsdb

    <Fact>
    Public Sub Pruefziffer_FollowsTheCheckDigitRule()
        ' The result is a string with a leading space before the digit, so the empty string yields
        ' " 0" and not "0"; callers below call Trim before comparing it to a single digit.
        Assert.Equal(" 1", db.Pruefziffer("1"))
        Assert.Equal(" 0", db.Pruefziffer(""))
        Assert.Equal(" 8", db.Pruefziffer("000202600000002"))
        ' A non-digit counts as 0.
        Assert.Equal(db.Pruefziffer("10"), db.Pruefziffer("1x"))
    End Sub

    <Fact>
    Public Sub Get_Num_Value_StripsDotsAndHyphens()
        Assert.Equal("123456", db.Get_Num_Value("12.345-6"))
    End Sub

    <Fact>
    Public Sub Get_Mitarbieter_ListsTheActiveEmployees()
        ' The first call's result is discarded, so the assertion below checks what a repeated call
        ' returns; the expected array is in alphabetical order by surname and leaves out employees
        ' who are not active.
        db.Get_Mitarbieter()
        Dim asMitarbeiter As String() = db.Get_Mitarbieter().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Mitarbeiter"))).ToArray()
        Assert.Equal({"Beispiel Anna, TG0002", "Muster Hans, TG0001"}, asMitarbeiter)
    End Sub

    <Fact>
    Public Sub CheckPartner_FindsAStoredPartner_AlsoWithDotsAndHyphens()
        Assert.True(db.CheckPartner("123456"))
        ' Dots and hyphens are stripped the same way Get_Num_Value does it, so both spellings find
        ' the same stored partner.
        Assert.True(db.CheckPartner("12.345-6"))
    End Sub

    <Fact>
    Public Sub CheckPartner_UnknownPartner_IsFalse()
        Assert.False(db.CheckPartner("999999"))
        Assert.False(db.CheckPartner("abc"))
    End Sub

    <Fact>
    Public Sub CheckDokumenttyp_IsTrueOnlyForAnActiveType()
        Assert.True(db.CheckDokumenttyp("10"))
        ' Type 30 is expected to exist but be inactive, and 99 not to exist; both must give False.
        Assert.False(db.CheckDokumenttyp("30"))
        Assert.False(db.CheckDokumenttyp("99"))
    End Sub

    <Fact>
    Public Sub Generate_Key_GivesANewNumberWithCheckDigitEachCall()
        Dim sFirst As String = db.Generate_Key()
        Dim sSecond As String = db.Generate_Key()
        ' The key is 22 characters: "OFFEDK", "000", the four-digit year, an eight-digit running
        ' number and one check digit.
        Assert.Matches("^OFFEDK000" & Year(Now) & "\d{9}$", sFirst)
        ' Characters 6 to 20 ("000", the year and the running number) are what the check digit
        ' covers; for example, "000202600000002" gives 8.
        Assert.Equal(db.Pruefziffer(sFirst.Substring(6, 15)).Trim(), sFirst.Substring(21))
        ' Characters 13 to 20 hold the running number, so the second call must give a strictly
        ' larger one.
        Assert.True(CLng(sSecond.Substring(13, 8)) > CLng(sFirst.Substring(13, 8)))
    End Sub

    <Fact>
    Public Sub Gen_MELNOTOR_StoresALabelRowUnderTheReturnedNumber()
        Dim sMelnotor As String = db.Gen_MELNOTOR("OFFEDK-MELNOTOR-TEST", 1)
        ' The label number is ten digits: the last two digits of the year, seven more digits and a
        ' check digit over the first nine.
        Assert.Matches("^" & Right(CStr(Year(Now)), 2) & "\d{8}$", sMelnotor)
        Assert.Equal(db.Pruefziffer(sMelnotor.Substring(0, 9)).Trim(), sMelnotor.Substring(9))

        Dim oBarcodeetikette As New clsBarcodeetikette With {.sConnectionString = db.Connectionstring}
        ' The label is read back by its number alone, so the row must have been written under
        ' exactly the returned value.
        oBarcodeetikette.iBarcodenr = CLng(sMelnotor)
        Assert.Equal(1, oBarcodeetikette.SelectOne().Rows.Count)
        Assert.Equal("OFFEDK-MELNOTOR-TEST", oBarcodeetikette.sDokumentid.Value)
    End Sub
End Class
