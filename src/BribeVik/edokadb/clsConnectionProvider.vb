Option Explicit On
Option Strict On

Imports System.Data.SqlClient

Namespace BribeVik.edokadb
''' <summary>
''' Holds the one SqlConnection that several data classes share through their
''' cpMainConnectionProvider property. The connection object stays the same for the lifetime of
''' the provider, so a class handed the provider before it is opened uses it as well.
''' </summary>
Public Class clsConnectionProvider

#Region " Declaration of class members "

  ''' The shared connection
  Private m_scoDBConnection As SqlConnection

  ''' The transaction running on the shared connection, Nothing when none is pending
  Private m_stCurrentTransaction As SqlTransaction

#End Region

#Region " Constructor "

  Public Sub New()
    m_scoDBConnection = New SqlConnection
    m_stCurrentTransaction = Nothing
  End Sub

#End Region

#Region " Class Methods "

  ''' <summary>
  ''' Opens the shared connection.
  ''' </summary>
  Public Sub OpenConnection()
    m_scoDBConnection.Open()
  End Sub

  ''' <summary>
  ''' Closes the shared connection. A pending transaction is committed when
  ''' bCommitPendingTransactions is True and rolled back otherwise.
  ''' </summary>
  Public Sub CloseConnection(ByVal bCommitPendingTransactions As Boolean)
    If bIsTransactionPending Then
      If bCommitPendingTransactions Then
        m_stCurrentTransaction.Commit()
      Else
        m_stCurrentTransaction.Rollback()
      End If
      m_stCurrentTransaction = Nothing
    End If
    m_scoDBConnection.Close()
  End Sub

#End Region

#Region " Class properties "

  ''' <summary>
  ''' Sets the connection string of the shared connection.
  ''' </summary>
  Public WriteOnly Property sConnectionString() As String
    Set(ByVal Value As String)
      m_scoDBConnection.ConnectionString = Value
    End Set
  End Property

  Public ReadOnly Property scoDBConnection() As SqlConnection
    Get
      Return m_scoDBConnection
    End Get
  End Property

  Public ReadOnly Property bIsTransactionPending() As Boolean
    Get
      Return Not m_stCurrentTransaction Is Nothing
    End Get
  End Property

  Public ReadOnly Property stCurrentTransaction() As SqlTransaction
    Get
      Return m_stCurrentTransaction
    End Get
  End Property

#End Region

End Class
End Namespace
