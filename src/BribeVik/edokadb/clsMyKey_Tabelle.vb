Namespace BribeVik.edokadb
    ''' <summary>
    ''' The key table as clsdb uses it: hands out the next number of a named key.
    ''' </summary>
    Public Class clsMyKey_Tabelle
        Inherits clsKey_tabelle

        ''' <summary>
        ''' Counts up key_wert of the key_tabelle row whose beschreibung is sBeschreibung, stores it
        ''' and returns the new value. A closed connection, owned or shared, is opened for the call
        ''' and closed again; an open shared one is left open.
        ''' </summary>
        Public Function get_dbkey(ByVal sBeschreibung As String) As Long

            Dim scmKey As New SqlClient.SqlCommand
            scmKey.CommandText = "update key_tabelle set key_wert = key_wert + 1 where beschreibung = @sbeschreibung; " & _
                                 "select key_wert from key_tabelle where beschreibung = @sbeschreibung"
            scmKey.Connection = m_scoMainConnection
            Dim bOpenedHere As Boolean = (m_scoMainConnection.State = ConnectionState.Closed)

            Try
                scmKey.Parameters.Add(New SqlClient.SqlParameter("@sbeschreibung", SqlDbType.VarChar, 255)).Value = sBeschreibung

                If bOpenedHere Then
                    m_scoMainConnection.Open()
                End If
                If Not m_bMainConnectionIsCreatedLocal AndAlso m_cpMainConnectionProvider.bIsTransactionPending Then
                    scmKey.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                End If

                Return CLng(scmKey.ExecuteScalar())
            Catch exc As Exception

                Throw New Exception("clsMyKey_Tabelle::get_dbkey::Error occured.", exc)
            Finally
                If bOpenedHere Then
                    m_scoMainConnection.Close()
                End If
                scmKey.Dispose()
            End Try
        End Function

    End Class
End Namespace
