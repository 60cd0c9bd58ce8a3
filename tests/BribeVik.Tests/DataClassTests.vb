Imports System.Data.SqlTypes

Public Class DataClassTests
    ''' <summary>
    ''' Every test here connects to the same database that clsdb points to.
    ''' </summary>
    Private ReadOnly sConnectionString As String = New clsdb().Connectionstring

    <Fact>
    Public Sub Barcodeetikette_InsertUpdateSelectDelete_OnItsOwnConnection()
        ' A fixed number is used; the row is deleted at the end so the number is free for the next
        ' run.
        Dim lBarcodenr As Long = 9900000001L
        Dim oEtikette As New clsBarcodeetikette With {.sConnectionString = sConnectionString, .iBarcodenr = lBarcodenr,
            .sDokumentid = "DOK-1", .bAktiv = True, .daErstellt_am = Now, .iMandantnr = 1}
        Assert.True(oEtikette.Insert())
        oEtikette.sDokumentid = "DOK-2"
        Assert.True(oEtikette.Update())

        Dim oGelesen As New clsBarcodeetikette With {.sConnectionString = sConnectionString, .iBarcodenr = lBarcodenr}
        Assert.Equal(1, oGelesen.SelectOne().Rows.Count)
        Assert.Equal("DOK-2", oGelesen.sDokumentid.Value)
        Assert.True(oGelesen.bAktiv.Value)
        ' iMutierer was never set on insert, so it must come back as SQL null and not as a default
        ' value.
        Assert.True(oGelesen.iMutierer.IsNull)
        Assert.Contains(oGelesen.SelectAll().Rows.Cast(Of DataRow)(), Function(r) CLng(r("barcodenr")) = lBarcodenr)

        Assert.True(oEtikette.Delete())
        Assert.Equal(0, oGelesen.SelectOne().Rows.Count)
        ' A select that finds no row still reports error code 0, so an empty result is not treated
        ' as a failure.
        Assert.Equal(0, oGelesen.iErrorCode.Value)
    End Sub

    <Fact>
    Public Sub Barcodeetikette_InsertOfAnExistingNumber_RaisesTheWrappedException()
        ' No Delete follows, so the first Insert's result is ignored: it either creates the row or
        ' finds it left over from an earlier run, and either way the row exists before the second
        ' Insert.
        Dim oEtikette As New clsBarcodeetikette With {.sConnectionString = sConnectionString, .iBarcodenr = 9800000001L, .sDokumentid = "DOK"}
        oEtikette.Insert()
        ' A duplicate key does not return False; it throws a plain Exception whose message names
        ' the class and method and whose inner exception is the SqlException.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() oEtikette.Insert())
        Assert.StartsWith("clsBarcodeetikette::Insert::Error occured.", ex.Message)
        Assert.IsType(Of SqlClient.SqlException)(ex.InnerException)
    End Sub

    <Fact>
    Public Sub Key_tabelle_InsertUpdateSelectDelete_OnTheProvidersConnection()
        ' Both objects share this provider's connection instead of their own connection strings,
        ' so the connection must be opened before any command runs.
        Dim cpProvider As New clsConnectionProvider With {.sConnectionString = sConnectionString}
        Dim oKey As New clsKey_tabelle
        oKey.cpMainConnectionProvider = cpProvider
        cpProvider.OpenConnection()
        oKey.iKeynr = 77
        oKey.sBeschreibung = "test"
        oKey.iKey_wert = 5
        Assert.True(oKey.Insert())
        oKey.iKey_wert = 6
        Assert.True(oKey.Update())

        Dim oGelesen As New clsKey_tabelle
        oGelesen.cpMainConnectionProvider = cpProvider
        oGelesen.iKeynr = 77
        Assert.Equal(1, oGelesen.SelectOne().Rows.Count)
        Assert.Equal("test", oGelesen.sBeschreibung.Value)
        Assert.Equal(6, oGelesen.iKey_wert.Value)
        Assert.True(oGelesen.iMandantnr.IsNull)
        ' The key table is expected to already hold a row described as "dokument", beside the test
        ' row.
        Assert.Contains(oGelesen.SelectAll().Rows.Cast(Of DataRow)(), Function(r) CStr(r("beschreibung")) = "dokument")

        Assert.True(oKey.Delete())
        Assert.Equal(0, oGelesen.SelectOne().Rows.Count)
        ' The provider opened the connection, so it also closes it once both objects are done.
        cpProvider.CloseConnection(True)
    End Sub

    <Fact>
    Public Sub Dokument_DOCM_Script_InsertAssignsTheNumber_SelectOneFindsIt()
        Dim oScript As New clsDokument_DOCM_Script With {.sConnectionString = sConnectionString, .sDokumentid = "DOK-S", .sScript = "script", .daErstellt_am = Now}
        Assert.True(oScript.Insert())
        ' The entry number is not set by the caller; Insert fills it in from the database.
        Assert.False(oScript.iNrEintrag.IsNull)

        ' Only the entry number is given, so the select must find the row by that number alone.
        Dim oGelesen As New clsDokument_DOCM_Script With {.sConnectionString = sConnectionString, .iNrEintrag = oScript.iNrEintrag}
        Assert.Equal(1, oGelesen.SelectOneWNrEintragLogic().Rows.Count)
        Assert.Equal("script", oGelesen.sScript.Value)
        Assert.Contains(oGelesen.SelectAll().Rows.Cast(Of DataRow)(), Function(r) CInt(r("nreintrag")) = oScript.iNrEintrag.Value)
    End Sub

    <Fact>
    Public Sub SharedProvider_HandedOnBeforeItIsOpened_StaysOpenAfterDispose()
        Dim cpProvider As New clsConnectionProvider With {.sConnectionString = sConnectionString}
        ' No connection string is set; all database access goes through the provider given next.
        Dim oScript As New clsDokument_DOCM_Script With {.sDokumentid = "DOK-P"}
        oScript.cpMainConnectionProvider = cpProvider
        cpProvider.OpenConnection()
        Assert.True(oScript.Insert())
        ' Disposing an object that uses a shared provider must leave the provider's connection
        ' open for others.
        oScript.Dispose()
        Assert.Equal(ConnectionState.Open, cpProvider.scoDBConnection.State)
        cpProvider.CloseConnection(False)
        Assert.Equal(ConnectionState.Closed, cpProvider.scoDBConnection.State)
    End Sub
End Class
