' Maps two database tables onto classes that hold one row's columns in SqlTypes fields and move
' them through stored procedures. Each data method builds a SqlCommand for a dbo stored procedure
' and binds the fields as parameters, plus an @iErrorCode output. It runs the command on the
' inherited main connection and turns a nonzero error code into an exception. Callers set the
' properties before Insert, Update, Delete or a single-row select, and the single-row selects copy
' the first returned row back into the fields. The command opens and closes the connection per
' call only when the base class created it locally; otherwise it joins the connection provider's
' pending transaction.
Imports BribeVik.edokadb

Namespace BribeVik.edokadb
    ''' <summary>
    ''' Row object for the script table, keyed by the integer NrEintrag that the insert procedure
    ''' hands back. It offers insert, a lookup by NrEintrag and a full select.
    ''' </summary>
    Public Class clsDokument_DOCM_Script
        Inherits clsDBInteractionBase

#Region "Member variables"

        ''' <summary>
        ''' These start as the SqlTypes default value, which is Null, so a property never set
        ''' reaches the procedures as a database NULL.
        ''' </summary>
        Private m_daErstellt_am As SqlTypes.SqlDateTime
        Private m_iNrEintrag As SqlTypes.SqlInt32
        Private m_sDokumentid As SqlTypes.SqlString
        Private m_sScript As SqlTypes.SqlString

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Does no setup of its own; the connection fields used below belong to the base class.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region


#Region "Methods for database-access"

        ''' <summary>
        ''' Sends Dokumentid, Script and erstellt_am to the insert procedure, then stores the
        ''' generated NrEintrag it returns. Returns True or throws; it never returns False.
        ''' </summary>
        Public Overrides Function Insert() As Boolean


            Dim scmInsert As New SqlClient.SqlCommand

            ' The command text is a procedure name, so CommandType.StoredProcedure must stay in
            ' step with it or the name would be run as plain SQL.
            scmInsert.CommandText = "dbo.[pr_Dokument_DOCM_Script_Insert]"
            scmInsert.CommandType = CommandType.StoredProcedure

            scmInsert.Connection = m_scoMainConnection

            Try
                ' The SqlParameter arguments are name, type, size, direction, nullable flag,
                ' precision, scale, source column, row version and value. Only direction and value
                ' affect the call here.
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@sDokumentid", SqlDbType.VarChar, 255, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sDokumentid))
                ' Size 8000 caps the script text passed as VarChar. SqlParameter cuts longer input
                ' strings to Size.
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@sScript", SqlDbType.VarChar, 8000, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_sScript))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@daerstellt_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_daErstellt_am))
                ' Output parameter. The value passed in only sets its type, so that after
                ' execution Value comes back as an SqlInt32, which the double CType below relies
                ' on.
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@iNrEintrag", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iNrEintrag))
                ' Every procedure here reports failure through this output instead of raising; 0
                ' means success.
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                ' A locally created connection is owned by this call and is opened here and closed
                ' in Finally. A provider-supplied connection is assumed open and is left open.
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    ' Enlisting the command in the provider's open transaction is required:
                    ' SqlClient rejects a command on a connection that has a pending transaction
                    ' unless the command carries it.
                    If m_cpMainConnectionProvider.bIsTransactionPending Then
                        scmInsert.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' Output parameters are only filled after execution, so the reads below must come
                ' after this line.
                scmInsert.ExecuteNonQuery()

                ' If the procedure returns NULL, converting SqlInt32.Null to Integer throws, and
                ' the Catch wraps that like any other failure.
                m_iNrEintrag = New SqlTypes.SqlInt32(CType(CType(scmInsert.Parameters("@iNrEintrag").Value, SqlTypes.SqlInt32), Integer))
                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmInsert.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                ' Example: an error code of 5 raises "reported the ErrorCode: 5", which the Catch
                ' then wraps as the inner exception.
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_Dokument_DOCM_Script_Insert' reported the ErrorCode: " & m_iErrorCode.ToString)
                End If

                Return True
            Catch exc As Exception

                ' Every failure, including the error-code exception raised above, leaves as a new
                ' Exception naming class and method, with the cause kept as InnerException.
                Throw New Exception("clsDokument_DOCM_Script::Insert::Error occured.", exc)
            Finally
                ' Runs on success and on failure, so a locally owned connection is never left
                ' open. The command is disposed in either case.
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmInsert.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' Looks up one row by the current iNrEintrag and loads its columns into the fields.
        ''' Returns the filled table, which is empty when no row matches.
        ''' </summary>
        Public Function SelectOneWNrEintragLogic() As DataTable


            Dim scmSelNrEintragLogic As New SqlClient.SqlCommand
            scmSelNrEintragLogic.CommandText = "dbo.[pr_Dokument_DOCM_Script_SelectOneWNrEintragLogic]"
            scmSelNrEintragLogic.CommandType = CommandType.StoredProcedure

            Dim resultTable As New DataTable("Dokument_DOCM_Script")
            Dim sdaSelNrEintragLogic As New SqlClient.SqlDataAdapter(scmSelNrEintragLogic)

            scmSelNrEintragLogic.Connection = m_scoMainConnection

            Try
                ' Input-only and marked non-nullable, so iNrEintrag must be set first; an unset
                ' field goes out as NULL.
                scmSelNrEintragLogic.Parameters.Add(New SqlClient.SqlParameter("@iNrEintrag", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iNrEintrag))
                scmSelNrEintragLogic.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                'Check if the dataadapterconnection has to be opened
                If m_bMainConnectionIsCreatedLocal = True Then
                    'No Transaction needed
                    m_scoMainConnection.Open()
                Else
                    If m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        scmSelNrEintragLogic.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' Fill runs the procedure and adds its result rows to resultTable. The output
                ' parameters are read only after Fill returns.
                sdaSelNrEintragLogic.Fill(resultTable)

                m_iNrEintrag = New SqlTypes.SqlInt32(CType(CType(scmSelNrEintragLogic.Parameters("@iNrEintrag").Value, SqlTypes.SqlInt32), Integer))
                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmSelNrEintragLogic.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_Dokument_DOCM_Script_SelectOneWNrEintragLogic' reported the ErrorCode: " & m_iErrorCode.ToString)
                Else
                    ' With no matching row the fields keep their previous values, so callers must
                    ' check the returned table's row count rather than the properties.
                    If resultTable.Rows.Count > 0 Then
                        ' NrEintrag is read without a DBNull check, matching the rule in the
                        ' iNrEintrag setter that this value is never NULL.
                        m_iNrEintrag = New SqlTypes.SqlInt32(CType(resultTable.Rows(0)("NrEintrag"), Integer))
                        ' DBNull from the table becomes the matching SqlTypes Null, so a NULL
                        ' column round-trips back to NULL on the next insert.
                        If resultTable.Rows(0)("Dokumentid") Is System.DBNull.Value Then
                            m_sDokumentid = SqlTypes.SqlString.Null
                        Else
                            m_sDokumentid = New SqlTypes.SqlString(CType(resultTable.Rows(0)("Dokumentid"), String))
                        End If
                        If resultTable.Rows(0)("Script") Is System.DBNull.Value Then
                            m_sScript = SqlTypes.SqlString.Null
                        Else
                            m_sScript = New SqlTypes.SqlString(CType(resultTable.Rows(0)("Script"), String))
                        End If
                        If resultTable.Rows(0)("erstellt_am") Is System.DBNull.Value Then
                            m_daErstellt_am = SqlTypes.SqlDateTime.Null
                        Else
                            m_daErstellt_am = New SqlTypes.SqlDateTime(CType(resultTable.Rows(0)("erstellt_am"), Date))
                        End If
                    End If
                End If

                ' Only the first row is copied into the fields; any further rows are still in the
                ' returned table.
                Return resultTable
            Catch exc As Exception

                Throw New Exception("clsDokument_DOCM_Script::SelectOneWNrEintragLogic::Error occured.", exc)
            Finally
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmSelNrEintragLogic.Dispose()
                sdaSelNrEintragLogic.Dispose()
            End Try
        End Function

        ' Hier bei SelectAll kein OneWFremdschluessel mehr verwenden.
        Public Overrides Function SelectAll() As DataTable


            ' Returns every row of the table. The fields of this object are not touched, only the
            ' error code.
            Dim scmSelAll As New SqlClient.SqlCommand
            scmSelAll.CommandText = "dbo.[pr_Dokument_DOCM_Script_SelectAll]"
            scmSelAll.CommandType = CommandType.StoredProcedure

            Dim resultTable As New DataTable("Dokument_DOCM_Script")
            Dim sdaSelAll As New SqlClient.SqlDataAdapter(scmSelAll)

            scmSelAll.Connection = m_scoMainConnection

            Try
                scmSelAll.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                'Check if the dataadapterconnection has to be opened
                If m_bMainConnectionIsCreatedLocal = True Then
                    'No Transaction needed
                    m_scoMainConnection.Open()
                Else
                    If m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        scmSelAll.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' The table gets its columns from the procedure's result set, so column names
                ' follow the procedure, not this class.
                sdaSelAll.Fill(resultTable)

                ' The error code is checked after Fill, so a failing procedure still fills
                ' whatever rows it produced before this throws.
                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmSelAll.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_Dokument_DOCM_Script_SelectAll' reported the ErrorCode: " & m_iErrorCode.ToString)
                End If

                Return resultTable
            Catch exc As Exception

                Throw New Exception("clsDokument_DOCM_Script::SelectAll::Error occured.", exc)
            Finally
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmSelAll.Dispose()
                sdaSelAll.Dispose()
            End Try
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' Rejects Null because this is the row key used by SelectOneWNrEintragLogic. The fields
        ''' can still be Null before the first set or insert.
        ''' </summary>
        Public Property iNrEintrag() As SqlTypes.SqlInt32
            Get
                Return m_iNrEintrag
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                If Value.IsNull Then
                    Throw New ArgumentOutOfRangeException("iNrEintrag", "iNrEintrag can't be NULL")
                End If
                m_iNrEintrag = Value
            End Set
        End Property

        ''' <summary>
        ''' Accepts Null, which is stored and sent as a database NULL.
        ''' </summary>
        Public Property sDokumentid() As SqlTypes.SqlString
            Get
                Return m_sDokumentid
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sDokumentid = Value
            End Set
        End Property


        ''' <summary>
        ''' Accepts Null. Non-null text longer than 8000 characters is cut by the parameter size in
        ''' Insert.
        ''' </summary>
        Public Property sScript() As SqlTypes.SqlString
            Get
                Return m_sScript
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                m_sScript = Value
            End Set
        End Property

        ''' <summary>
        ''' Passed to the insert procedure as given; no value is filled in here when it is Null.
        ''' </summary>
        Public Property daErstellt_am() As SqlTypes.SqlDateTime
            Get
                Return m_daErstellt_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daErstellt_am = Value
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Row object for the key table, addressed by keynr, with full insert, update, delete, single
    ''' select and full select. Three columns (keynr, beschreibung, key_wert) are required and
    ''' enforced non-null by their property setters.
    ''' </summary>
    Public Class clsKey_tabelle
        Inherits clsDBInteractionBase

#Region "Member variables"

        ''' <summary>
        ''' All start as Null. keynr, beschreibung and key_wert must be set through the properties
        ''' before Insert or Update, or they go out as NULL.
        ''' </summary>
        Private m_bAktiv As SqlTypes.SqlBoolean
        Private m_daErstellt_am As SqlTypes.SqlDateTime
        Private m_daMutiert_am As SqlTypes.SqlDateTime
        Private m_iMutierer As SqlTypes.SqlInt32
        Private m_iKeynr As SqlTypes.SqlInt32
        Private m_iKey_wert As SqlTypes.SqlInt32
        Private m_iMandantnr As SqlTypes.SqlInt32
        Private m_sBeschreibung As SqlTypes.SqlString

#End Region

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region


#Region "Methods for database-access"

        ''' <summary>
        ''' Unlike the script insert, the key number is an input supplied by the caller, and nothing
        ''' but the error code comes back.
        ''' </summary>
        Public Overrides Function Insert() As Boolean


            Dim scmInsert As New SqlClient.SqlCommand

            scmInsert.CommandText = "dbo.[pr_key_tabelle_Insert]"
            scmInsert.CommandType = CommandType.StoredProcedure

            scmInsert.Connection = m_scoMainConnection

            Try
                ' These three parameters are flagged non-nullable, in line with the setters that
                ' reject Null for the same fields.
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@ikeynr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iKeynr))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@sbeschreibung", SqlDbType.VarChar, 255, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, m_sBeschreibung))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@ikey_wert", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iKey_wert))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@imandantnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iMandantnr))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@baktiv", SqlDbType.Bit, 1, ParameterDirection.Input, True, 1, 0, "", DataRowVersion.Proposed, m_bAktiv))
                ' Precision 23 and scale 3 are the metadata of SQL Server datetime, which stores
                ' time to milliseconds.
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@daerstellt_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daErstellt_am))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@damutiert_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daMutiert_am))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@imutierer", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iMutierer))
                scmInsert.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    If m_cpMainConnectionProvider.bIsTransactionPending Then
                        scmInsert.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                ' No result set or row count is read; success is judged only by @iErrorCode.
                scmInsert.ExecuteNonQuery()


                ' No other output parameter exists here, so the object's fields are unchanged by
                ' Insert.
                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmInsert.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_key_tabelle_Insert' reported the ErrorCode: " & m_iErrorCode.ToString)
                End If

                Return True
            Catch exc As Exception

                Throw New Exception("clsKey_tabelle::Insert::Error occured.", exc)
            Finally
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmInsert.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' Sends every field to the update procedure, keyed by keynr. Null optional fields are sent
        ''' as NULL, so setting a property to Null is how a column gets cleared.
        ''' </summary>
        Public Overrides Function Update() As Boolean


            Dim scmUpdate As New SqlClient.SqlCommand

            scmUpdate.CommandText = "dbo.[pr_key_tabelle_Update]"
            scmUpdate.CommandType = CommandType.StoredProcedure

            scmUpdate.Connection = m_scoMainConnection

            Try
                ' Same parameter list as Insert. The procedure receives keynr as the row to change
                ' along with the new values.
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@ikeynr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iKeynr))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@sbeschreibung", SqlDbType.VarChar, 255, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Proposed, m_sBeschreibung))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@ikey_wert", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iKey_wert))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@imandantnr", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iMandantnr))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@baktiv", SqlDbType.Bit, 1, ParameterDirection.Input, True, 1, 0, "", DataRowVersion.Proposed, m_bAktiv))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@daerstellt_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daErstellt_am))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@damutiert_am", SqlDbType.DateTime, 8, ParameterDirection.Input, True, 23, 3, "", DataRowVersion.Proposed, m_daMutiert_am))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@imutierer", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_iMutierer))
                scmUpdate.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    If m_cpMainConnectionProvider.bIsTransactionPending Then
                        scmUpdate.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                scmUpdate.ExecuteNonQuery()


                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmUpdate.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_key_tabelle_Update' reported the ErrorCode: " & m_iErrorCode.ToString)
                End If

                Return True
            Catch exc As Exception

                Throw New Exception("clsKey_tabelle::Update::Error occured.", exc)
            Finally
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmUpdate.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Deletes by keynr only; the other fields are neither sent nor cleared after the call.
        ''' </summary>
        Public Overrides Function Delete() As Boolean


            Dim scmDelete As New SqlClient.SqlCommand

            scmDelete.CommandText = "dbo.[pr_key_tabelle_Delete]"
            scmDelete.CommandType = CommandType.StoredProcedure

            scmDelete.Connection = m_scoMainConnection

            Try
                ' keynr must be set first. An unset key goes out as NULL despite the non-nullable
                ' flag, which is only metadata.
                scmDelete.Parameters.Add(New SqlClient.SqlParameter("@ikeynr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iKeynr))
                scmDelete.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Open()
                Else
                    If m_cpMainConnectionProvider.bIsTransactionPending Then
                        scmDelete.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                scmDelete.ExecuteNonQuery()

                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmDelete.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_key_tabelle_Delete' reported the ErrorCode: " & m_iErrorCode.ToString)
                End If

                Return True
            Catch exc As Exception

                Throw New Exception("clsKey_tabelle::Delete::Error occured.", exc)
            Finally
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmDelete.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Reads one row by keynr and refreshes every field from it. Returns the table, which is
        ''' empty if the key is not found.
        ''' </summary>
        Public Overrides Function SelectOne() As DataTable


            Dim scmSelOne As New SqlClient.SqlCommand
            scmSelOne.CommandText = "dbo.[pr_key_tabelle_SelectOne]"
            scmSelOne.CommandType = CommandType.StoredProcedure

            Dim resultTable As New DataTable("key_tabelle")
            Dim sdaSelOne As New SqlClient.SqlDataAdapter(scmSelOne)

            scmSelOne.Connection = m_scoMainConnection

            Try
                ' Only the key and the error code are bound; all other columns come back in the
                ' result set.
                scmSelOne.Parameters.Add(New SqlClient.SqlParameter("@ikeynr", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Proposed, m_iKeynr))
                scmSelOne.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                'Check if the dataadapterconnection has to be opened
                If m_bMainConnectionIsCreatedLocal = True Then
                    'No Transaction needed
                    m_scoMainConnection.Open()
                Else
                    If m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        scmSelOne.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                sdaSelOne.Fill(resultTable)

                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmSelOne.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_key_tabelle_SelectOne' reported the ErrorCode: " & m_iErrorCode.ToString)
                Else
                    ' With zero rows, every field keeps its old value, including values set by the
                    ' caller.
                    If resultTable.Rows.Count > 0 Then
                        m_iKeynr = New SqlTypes.SqlInt32(CType(resultTable.Rows(0)("keynr"), Integer))
                        ' beschreibung and key_wert are cast without a DBNull check. A NULL in
                        ' either would make the cast throw, which the Catch wraps.
                        m_sBeschreibung = New SqlTypes.SqlString(CType(resultTable.Rows(0)("beschreibung"), String))
                        m_iKey_wert = New SqlTypes.SqlInt32(CType(resultTable.Rows(0)("key_wert"), Integer))
                        ' Each nullable column maps DBNull to the SqlTypes Null and any other
                        ' value through a direct cast to the .NET type.
                        If resultTable.Rows(0)("mandantnr") Is System.DBNull.Value Then
                            m_iMandantnr = SqlTypes.SqlInt32.Null
                        Else
                            m_iMandantnr = New SqlTypes.SqlInt32(CType(resultTable.Rows(0)("mandantnr"), Integer))
                        End If
                        If resultTable.Rows(0)("aktiv") Is System.DBNull.Value Then
                            m_bAktiv = SqlTypes.SqlBoolean.Null
                        Else
                            m_bAktiv = New SqlTypes.SqlBoolean(CType(resultTable.Rows(0)("aktiv"), Boolean))
                        End If
                        If resultTable.Rows(0)("erstellt_am") Is System.DBNull.Value Then
                            m_daErstellt_am = SqlTypes.SqlDateTime.Null
                        Else
                            m_daErstellt_am = New SqlTypes.SqlDateTime(CType(resultTable.Rows(0)("erstellt_am"), Date))
                        End If
                        If resultTable.Rows(0)("mutiert_am") Is System.DBNull.Value Then
                            m_daMutiert_am = SqlTypes.SqlDateTime.Null
                        Else
                            m_daMutiert_am = New SqlTypes.SqlDateTime(CType(resultTable.Rows(0)("mutiert_am"), Date))
                        End If
                        If resultTable.Rows(0)("mutierer") Is System.DBNull.Value Then
                            m_iMutierer = SqlTypes.SqlInt32.Null
                        Else
                            m_iMutierer = New SqlTypes.SqlInt32(CType(resultTable.Rows(0)("mutierer"), Integer))
                        End If
                    End If
                End If

                ' The returned table and the fields hold the same first row, so either may be used
                ' after a successful call.
                Return resultTable
            Catch exc As Exception

                Throw New Exception("clsKey_tabelle::SelectOne::Error occured.", exc)
            Finally
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmSelOne.Dispose()
                sdaSelOne.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' Returns all rows without changing any field except the inherited error code.
        ''' </summary>
        Public Overrides Function SelectAll() As DataTable


            Dim scmSelAll As New SqlClient.SqlCommand
            scmSelAll.CommandText = "dbo.[pr_key_tabelle_SelectAll]"
            scmSelAll.CommandType = CommandType.StoredProcedure

            Dim resultTable As New DataTable("key_tabelle")
            Dim sdaSelAll As New SqlClient.SqlDataAdapter(scmSelAll)

            scmSelAll.Connection = m_scoMainConnection

            Try
                ' Only the error code is bound, so the procedure takes no filter and returns the
                ' whole table.
                scmSelAll.Parameters.Add(New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, m_iErrorCode))

                'Check if the dataadapterconnection has to be opened
                If m_bMainConnectionIsCreatedLocal = True Then
                    'No Transaction needed
                    m_scoMainConnection.Open()
                Else
                    If m_cpMainConnectionProvider.bIsTransactionPending = True Then
                        scmSelAll.Transaction = m_cpMainConnectionProvider.stCurrentTransaction
                    End If
                End If

                sdaSelAll.Fill(resultTable)

                m_iErrorCode = New SqlTypes.SqlInt32(CType(CType(scmSelAll.Parameters("@iErrorCode").Value, SqlTypes.SqlInt32), Integer))
                If Not m_iErrorCode.Equals(New SqlTypes.SqlInt32(0)) Then
                    Throw New Exception("Stored Procedure 'pr_key_tabelle_SelectAll' reported the ErrorCode: " & m_iErrorCode.ToString)
                End If

                Return resultTable
            Catch exc As Exception

                Throw New Exception("clsKey_tabelle::SelectAll::Error occured.", exc)
            Finally
                If m_bMainConnectionIsCreatedLocal Then
                    m_scoMainConnection.Close()
                End If
                scmSelAll.Dispose()
                sdaSelAll.Dispose()
            End Try
        End Function


#End Region

#Region "Properties"

        ''' <summary>
        ''' Rejects Null because Update, Delete and SelectOne all locate the row by this key.
        ''' </summary>
        Public Property iKeynr() As SqlTypes.SqlInt32
            Get
                Return m_iKeynr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                If Value.IsNull Then
                    Throw New ArgumentOutOfRangeException("iKeynr", "iKeynr can't be NULL")
                End If
                m_iKeynr = Value
            End Set
        End Property

        ''' <summary>
        ''' Rejects Null, matching the insert and update parameters that mark this column
        ''' non-nullable and SelectOne, which reads it without a DBNull check.
        ''' </summary>
        Public Property sBeschreibung() As SqlTypes.SqlString
            Get
                Return m_sBeschreibung
            End Get
            Set(ByVal Value As SqlTypes.SqlString)
                If Value.IsNull Then
                    Throw New ArgumentOutOfRangeException("sBeschreibung", "sBeschreibung can't be NULL")
                End If
                m_sBeschreibung = Value
            End Set
        End Property


        ''' <summary>
        ''' Same non-null rule as sBeschreibung, for the integer value column.
        ''' </summary>
        Public Property iKey_wert() As SqlTypes.SqlInt32
            Get
                Return m_iKey_wert
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                If Value.IsNull Then
                    Throw New ArgumentOutOfRangeException("iKey_wert", "iKey_wert can't be NULL")
                End If
                m_iKey_wert = Value
            End Set
        End Property

        ''' <summary>
        ''' Nullable; a Null here is stored as a database NULL by Insert and Update.
        ''' </summary>
        Public Property iMandantnr() As SqlTypes.SqlInt32
            Get
                Return m_iMandantnr
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iMandantnr = Value
            End Set
        End Property


        ''' <summary>
        ''' SqlBoolean with three states: True, False and Null. Null is sent as NULL, not as False.
        ''' </summary>
        Public Property bAktiv() As SqlTypes.SqlBoolean
            Get
                Return m_bAktiv
            End Get
            Set(ByVal Value As SqlTypes.SqlBoolean)
                m_bAktiv = Value
            End Set
        End Property

        ''' <summary>
        ''' Passed through unchanged; this class sets no timestamps itself, so callers supply
        ''' erstellt_am and mutiert_am.
        ''' </summary>
        Public Property daErstellt_am() As SqlTypes.SqlDateTime
            Get
                Return m_daErstellt_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daErstellt_am = Value
            End Set
        End Property

        Public Property daMutiert_am() As SqlTypes.SqlDateTime
            Get
                Return m_daMutiert_am
            End Get
            Set(ByVal Value As SqlTypes.SqlDateTime)
                m_daMutiert_am = Value
            End Set
        End Property

        ''' <summary>
        ''' Nullable integer sent with every insert and update, alongside mutiert_am.
        ''' </summary>
        Public Property iMutierer() As SqlTypes.SqlInt32
            Get
                Return m_iMutierer
            End Get
            Set(ByVal Value As SqlTypes.SqlInt32)
                m_iMutierer = Value
            End Set
        End Property

#End Region

    End Class

End Namespace
