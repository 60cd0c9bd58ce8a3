' Maps one row of the barcodeetikette table onto typed fields and moves it to and from SQL Server
' through five stored procedures, one for each CRUD method. Each method builds a SqlCommand and
' binds the relevant fields plus an @iErrorCode output parameter. It runs the command on the
' connection held by clsDBInteractionBase and raises an exception when the procedure reports a
' nonzero code. Callers set iBarcodenr and the other properties, then call Insert, Update, Delete
' or SelectOne. SelectOne also copies the first returned row back into the fields. Before any
' call, the base class needs either sConnectionString or cpMainConnectionProvider set so that the
' connection can be used.
Option Strict On
Option Explicit On 

Imports BribeVik.edokadb
Imports System.Data.SqlTypes

Namespace BribeVik.edokadb
''' <summary>
''' Inherits connection handling, m_iErrorCode and Dispose from clsDBInteractionBase and overrides
''' its five CRUD methods, which in the base only throw NotImplementedException.
''' </summary>
Public Class clsBarcodeetikette
    Inherits clsDBInteractionBase


#Region " Declaration of class members "

    ''' <summary>
    ''' Column values are held as System.Data.SqlTypes structures so that a database NULL can be
    ''' represented; a field never assigned keeps the structure's default Null and reaches the
    ''' procedures as NULL.
    ''' </summary>
    Private m_bAktiv As SqlBoolean
    Private m_daErstellt_am As SqlDateTime
    Private m_daMutiert_am As SqlDateTime
    Private m_iMutierer As SqlInt32
    Private m_iMandantnr As SqlInt32
    ''' <summary>
    ''' Row key and the only value sent by Delete and SelectOne; it is the only parameter declared
    ''' non-nullable, and its property setter refuses Null, though the field itself starts as Null
    ''' until set.
    ''' </summary>
    Private m_iBarcodenr As SqlInt64
    Private m_sDokumentid As SqlString


#End Region

#Region " Constructor "


#End Region

#Region " Class Methods "

	''' Inserts a Barcodeetikette
    Public Overrides Function Insert() As Boolean

        'Create a SqlCommand object to execute the stored procedure
        Dim sccOneDBCommand As New SqlClient.SqlCommand
        ' Only the procedure name differs between the CRUD methods here; the connection is
        ' whatever the base currently holds, either locally created or shared through the
        ' provider.
        With sccOneDBCommand
            .CommandText = "dbo.[pr_barcodeetikette_Insert]"
            .CommandType = CommandType.StoredProcedure
            .Connection = m_scoMainConnection
        End With

        Try
            ' The arguments after the name are size, direction, nullability, precision, scale,
            ' source column, row version and value; precision 19 is the digit count of a BIGINT.
            ' Stored procedure parameters are bound by name, so the order of these Add calls does
            ' not matter to the procedure.
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@ibarcodenr", _
                            SqlDbType.BigInt, 8, ParameterDirection.Input, False, _
                            CType(19, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iBarcodenr))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@sdokumentid", _
                            SqlDbType.VarChar, 255, ParameterDirection.Input, True, _
                            CType(0, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_sDokumentid))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@imandantnr", _
                            SqlDbType.Int, 4, ParameterDirection.Input, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iMandantnr))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@baktiv", _
                            SqlDbType.Bit, 1, ParameterDirection.Input, True, _
                            CType(1, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_bAktiv))
            ' DATETIME parameters are declared with precision 23 and scale 3, the scale being its
            ' millisecond digits; both date fields use the same settings.
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@daerstellt_am", _
                            SqlDbType.DateTime, 8, ParameterDirection.Input, True, _
                            CType(23, Byte), CType(3, Byte), "", _
                            DataRowVersion.Proposed, m_daErstellt_am))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@damutiert_am", _
                            SqlDbType.DateTime, 8, ParameterDirection.Input, True, _
                            CType(23, Byte), CType(3, Byte), "", _
                            DataRowVersion.Proposed, m_daMutiert_am))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@imutierer", _
                            SqlDbType.Int, 4, ParameterDirection.Input, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iMutierer))
            ' The procedure writes its status code into this output parameter; the current
            ' m_iErrorCode passed as value only serves as the initial value and is replaced after
            ' execution.
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", _
                            SqlDbType.Int, 4, ParameterDirection.Output, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iErrorCode))
            ' A locally created connection is opened here and closed again in Finally, so each
            ' call makes its own short-lived open. A shared connection from the provider is not
            ' opened here and must already be open; when the provider has a transaction pending,
            ' the command has to carry that transaction, because SqlClient rejects commands on
            ' such a connection otherwise.
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Open()
            Else
                If m_cpMainConnectionProvider.bIsTransactionPending Then
                    sccOneDBCommand.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                End If
            End If
            sccOneDBCommand.ExecuteNonQuery()
            ' The output value is cast to SqlInt32 and converted through Integer; if the procedure
            ' leaves it NULL, that conversion throws and the Catch below wraps the error. The code
            ' stays in m_iErrorCode, readable through the inherited iErrorCode property.
            m_iErrorCode = New SqlInt32(CType(CType(sccOneDBCommand.Parameters.Item("@iErrorCode").Value, SqlInt32), Integer))
            ' Zero means success; any other code, for example 1, becomes an exception naming the
            ' procedure and the code, which the Catch then wraps once more.
            If Not m_iErrorCode.Equals(New SqlInt32(0)) Then
                Throw New Exception("Stored Procedure 'pr_barcodeetikette_Insert' reported the ErrorCode: " & m_iErrorCode.ToString)
            End If
            ' True is returned only on success; failures always surface as exceptions, never as
            ' False.
            Return True
        Catch ex As Exception
            ' Every failure, including the nonzero-code exception above, is rethrown wrapped with
            ' this method's name; in Insert the inner message is also appended to the text, and
            ' the original remains available as InnerException.
            Throw New Exception("clsBarcodeetikette::Insert::Error occured." & ex.Message, ex)
        Finally
            ' The connection is closed only when this object created it, so a shared connection
            ' stays open for the provider and its transaction; the command is disposed in every
            ' case.
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Close()
            End If
            sccOneDBCommand.Dispose()
        End Try

    End Function

    ''' Updates a Barcodeetikette
    Public Overrides Function Update() As Boolean

        'Create a SqlCommand object to execute the stored procedure
        Dim sccOneDBCommand As New SqlClient.SqlCommand
        ' Update binds the same eight parameters as Insert; which row changes is decided by
        ' @ibarcodenr inside the procedure.
        With sccOneDBCommand
            .CommandText = "dbo.[pr_barcodeetikette_Update]"
            .CommandType = CommandType.StoredProcedure
            .Connection = m_scoMainConnection
        End With

        Try
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@ibarcodenr", _
                            SqlDbType.BigInt, 8, ParameterDirection.Input, False, _
                            CType(19, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iBarcodenr))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@sdokumentid", _
                            SqlDbType.VarChar, 255, ParameterDirection.Input, True, _
                            CType(0, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_sDokumentid))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@imandantnr", _
                            SqlDbType.Int, 4, ParameterDirection.Input, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iMandantnr))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@baktiv", _
                            SqlDbType.Bit, 1, ParameterDirection.Input, True, _
                            CType(1, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_bAktiv))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@daerstellt_am", _
                            SqlDbType.DateTime, 8, ParameterDirection.Input, True, _
                            CType(23, Byte), CType(3, Byte), "", _
                            DataRowVersion.Proposed, m_daErstellt_am))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@damutiert_am", _
                            SqlDbType.DateTime, 8, ParameterDirection.Input, True, _
                            CType(23, Byte), CType(3, Byte), "", _
                            DataRowVersion.Proposed, m_daMutiert_am))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@imutierer", _
                            SqlDbType.Int, 4, ParameterDirection.Input, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iMutierer))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", _
                            SqlDbType.Int, 4, ParameterDirection.Output, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iErrorCode))
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Open()
            Else
                If m_cpMainConnectionProvider.bIsTransactionPending Then
                    sccOneDBCommand.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                End If
            End If
            sccOneDBCommand.ExecuteNonQuery()
            m_iErrorCode = New SqlInt32(CType(CType(sccOneDBCommand.Parameters.Item("@iErrorCode").Value, SqlInt32), Integer))
            If Not m_iErrorCode.Equals(New SqlInt32(0)) Then
                Throw New Exception("Stored Procedure 'pr_barcodeetikette_Update' reported the ErrorCode: " & m_iErrorCode.ToString)
            End If
            Return True
        Catch ex As Exception
            ' Unlike Insert, the wrapped message here does not include the inner message, so read
            ' InnerException for the cause.
            Throw New Exception("clsBarcodeetikette::Update::Error occured.", ex)
        Finally
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Close()
            End If
            sccOneDBCommand.Dispose()
        End Try

    End Function

    ''' Deletes a Barcodeetikette
    Public Overrides Function Delete() As Boolean

        'Create a SqlCommand object to execute the stored procedure
        Dim sccOneDBCommand As New SqlClient.SqlCommand
        With sccOneDBCommand
            .CommandText = "dbo.[pr_barcodeetikette_Delete]"
            .CommandType = CommandType.StoredProcedure
            .Connection = m_scoMainConnection
        End With

        Try
            ' Delete sends only the key and the status output; the other fields are neither sent
            ' nor cleared in this object.
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@ibarcodenr", _
                            SqlDbType.BigInt, 8, ParameterDirection.Input, False, _
                            CType(19, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iBarcodenr))
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", _
                            SqlDbType.Int, 4, ParameterDirection.Output, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iErrorCode))
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Open()
            Else
                If m_cpMainConnectionProvider.bIsTransactionPending Then
                    sccOneDBCommand.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                End If
            End If
            sccOneDBCommand.ExecuteNonQuery()
            m_iErrorCode = New SqlInt32(CType(CType(sccOneDBCommand.Parameters.Item("@iErrorCode").Value, SqlInt32), Integer))
            If Not m_iErrorCode.Equals(New SqlInt32(0)) Then
                Throw New Exception("Stored Procedure 'pr_barcodeetikette_Delete' reported the ErrorCode: " & m_iErrorCode.ToString)
            End If
            Return True
        Catch ex As Exception
            Throw New Exception("clsBarcodeetikette::Delete::Error occured.", ex)
        Finally
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Close()
            End If
            sccOneDBCommand.Dispose()
        End Try

    End Function

    ''' SelectOnes a Barcodeetikette
    Public Overrides Function SelectOne() As DataTable


        'Create a SqlCommand object to execute the stored procedure
        Dim sccOneDBCommand As New SqlClient.SqlCommand
        ' The adapter built below uses this command as its select command, and the connection is
        ' assigned afterwards, before execution.
        With sccOneDBCommand
            .CommandText = "dbo.[pr_barcodeetikette_SelectOne]"
            .CommandType = CommandType.StoredProcedure
        End With
        Dim dtBarcodeetikette As New DataTable("barcodeetikette")
        Dim sdaBarcodeetikette As New SqlClient.SqlDataAdapter(sccOneDBCommand)

        sccOneDBCommand.Connection = m_scoMainConnection
        Try
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@ibarcodenr", _
                            SqlDbType.BigInt, 8, ParameterDirection.Input, False, _
                            CType(19, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iBarcodenr))

            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", _
                            SqlDbType.Int, 4, ParameterDirection.Output, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iErrorCode))
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Open()
            Else
                If m_cpMainConnectionProvider.bIsTransactionPending Then
                    sccOneDBCommand.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                End If
            End If
            ' Fill runs the procedure and loads every returned row; if the connection is still
            ' closed, Fill opens and closes it by itself. The status code is read only after Fill,
            ' because output parameters are filled in once the result set has been consumed.
            sdaBarcodeetikette.Fill(dtBarcodeetikette)
            m_iErrorCode = New SqlInt32(CType(CType(sccOneDBCommand.Parameters.Item("@iErrorCode").Value, SqlInt32), Integer))
            If Not m_iErrorCode.Equals(New SqlInt32(0)) Then
                Throw New Exception("Stored Procedure 'pr_barcodeetikette_SelectOne' reported the ErrorCode: " & m_iErrorCode.ToString)
            End If
            ' Only the first row is copied into the fields; with no rows the fields keep their
            ' previous values and an empty table is returned. For example, a barcodenr without a
            ' matching row yields a table with zero rows while sDokumentid still shows the old
            ' value, so check the row count before relying on the properties.
            If dtBarcodeetikette.Rows.Count > 0 Then
                ' barcodenr is read without a DBNull check, so a NULL key in the result would make
                ' this cast throw; the Long then converts implicitly to SqlInt64.
                m_iBarcodenr = CType(dtBarcodeetikette.Rows(0)("barcodenr"), Long)
                ' Each nullable column maps DBNull to the Null of its SqlType; otherwise the CLR
                ' value converts implicitly, for example Integer to SqlInt32 or Date to
                ' SqlDateTime.
                If dtBarcodeetikette.Rows(0)("dokumentid") Is DBNull.Value Then
                    m_sDokumentid = SqlString.Null
                Else
                    m_sDokumentid = CType(dtBarcodeetikette.Rows(0)("dokumentid"), String)
                End If
                If dtBarcodeetikette.Rows(0)("mandantnr") Is DBNull.Value Then
                    m_iMandantnr = SqlInt32.Null
                Else
                    m_iMandantnr = CType(dtBarcodeetikette.Rows(0)("mandantnr"), Integer)
                End If
                If dtBarcodeetikette.Rows(0)("aktiv") Is DBNull.Value Then
                    m_bAktiv = SqlBoolean.Null
                Else
                    m_bAktiv = CType(dtBarcodeetikette.Rows(0)("aktiv"), Boolean)
                End If
                If dtBarcodeetikette.Rows(0)("erstellt_am") Is DBNull.Value Then
                    m_daErstellt_am = SqlDateTime.Null
                Else
                    m_daErstellt_am = CType(dtBarcodeetikette.Rows(0)("erstellt_am"), Date)
                End If
                If dtBarcodeetikette.Rows(0)("mutiert_am") Is DBNull.Value Then
                    m_daMutiert_am = SqlDateTime.Null
                Else
                    m_daMutiert_am = CType(dtBarcodeetikette.Rows(0)("mutiert_am"), Date)
                End If
                If dtBarcodeetikette.Rows(0)("mutierer") Is DBNull.Value Then
                    m_iMutierer = SqlInt32.Null
                Else
                    m_iMutierer = CType(dtBarcodeetikette.Rows(0)("mutierer"), Integer)
                End If
            End If
            ' The returned table, named barcodeetikette, holds all columns of all rows the
            ' procedure sent, not only the first row copied into the fields.
            Return dtBarcodeetikette
        Catch ex As Exception
            Throw New Exception("clsBarcodeetikette::SelectOne::Error occured.", ex)
        Finally
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Close()
            End If
            sccOneDBCommand.Dispose()
            ' The adapter is disposed together with the command; neither the returned table nor
            ' the fields depend on them after Fill.
            sdaBarcodeetikette.Dispose()
        End Try

    End Function

    ''' SelectAlls a Barcodeetikette
    Public Overrides Function SelectAll() As DataTable


        'Create a SqlCommand object to execute the stored procedure
        Dim sccOneDBCommand As New SqlClient.SqlCommand
        ' SelectAll takes no key; only the status output is bound, and the fields of this object
        ' are never changed.
        With sccOneDBCommand
            .CommandText = "dbo.[pr_barcodeetikette_SelectAll]"
            .CommandType = CommandType.StoredProcedure
        End With
        Dim dtBarcodeetikette As New DataTable("barcodeetikette")
        Dim sdaBarcodeetikette As New SqlClient.SqlDataAdapter(sccOneDBCommand)

        sccOneDBCommand.Connection = m_scoMainConnection
        Try
            sccOneDBCommand.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", _
                            SqlDbType.Int, 4, ParameterDirection.Output, True, _
                            CType(10, Byte), CType(0, Byte), "", _
                            DataRowVersion.Proposed, m_iErrorCode))
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Open()
            Else
                If m_cpMainConnectionProvider.bIsTransactionPending Then
                    sccOneDBCommand.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                End If
            End If
            sdaBarcodeetikette.Fill(dtBarcodeetikette)
            m_iErrorCode = New SqlInt32(CType(CType(sccOneDBCommand.Parameters.Item("@iErrorCode").Value, SqlInt32), Integer))
            If Not m_iErrorCode.Equals(New SqlInt32(0)) Then
                Throw New Exception("Stored Procedure 'pr_barcodeetikette_SelectAll' reported the ErrorCode: " & m_iErrorCode.ToString)
            End If
            ' The complete result set is returned unchanged, with every row and column as sent by
            ' the procedure.
            Return dtBarcodeetikette
        Catch ex As Exception
            Throw New Exception("clsBarcodeetikette::SelectAll::Error occured.", ex)
        Finally
            If m_bMainConnectionIsCreatedLocal Then
                m_scoMainConnection.Close()
            End If
            sccOneDBCommand.Dispose()
            sdaBarcodeetikette.Dispose()
        End Try

    End Function


    Public Property iBarcodenr() As SqlInt64
        Get
            Return m_iBarcodenr
        End Get
        Set(ByVal Value As SqlInt64)
            ' The key must not be Null; a Null value raises ArgumentOutOfRangeException and leaves
            ' the previous key in place. The other setters accept Null, which the procedures then
            ' receive as a database NULL.
            If Value.IsNull Then
                Throw New ArgumentOutOfRangeException("iBarcodenr", "iBarcodenr can't be NULL")
            Else
                m_iBarcodenr = Value
            End If
        End Set
    End Property

    Public Property sDokumentid() As SqlString
        Get
            Return m_sDokumentid
        End Get
        Set(ByVal Value As SqlString)
                m_sDokumentid = Value
        End Set
    End Property

    Public Property iMandantnr() As SqlInt32
        Get
            Return m_iMandantnr
        End Get
        Set(ByVal Value As SqlInt32)
            m_iMandantnr = Value
        End Set
    End Property

    Public Property bAktiv() As SqlBoolean
        Get
            Return m_bAktiv
        End Get
        Set(ByVal Value As SqlBoolean)
            m_bAktiv = Value
        End Set
    End Property

    Public Property daErstellt_am() As SqlDateTime
        Get
            Return m_daErstellt_am
        End Get
        Set(ByVal Value As SqlDateTime)
            m_daErstellt_am = Value
        End Set
    End Property

    Public Property daMutiert_am() As SqlDateTime
        Get
            Return m_daMutiert_am
        End Get
        Set(ByVal Value As SqlDateTime)
            m_daMutiert_am = Value
        End Set
    End Property

    Public Property iMutierer() As SqlInt32
        Get
            Return m_iMutierer
        End Get
        Set(ByVal Value As SqlInt32)
            m_iMutierer = Value
        End Set
    End Property


#End Region


End Class
End Namespace
