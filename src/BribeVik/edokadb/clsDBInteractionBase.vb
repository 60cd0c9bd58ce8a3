Option Explicit On
Option Strict On

Imports BribeVik.edokadb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Namespace BribeVik.edokadb
''' <summary>
''' The base of a class hierarchy built for the task to serve up database
''' accesses against the SQL Server database executing stored procedures.
''' Interface ICommonDBAccess defines five common methods which are
''' very or even all required by classes holding table specifc information
''' and performing database CRUD operations.
''' </summary>
Public MustInherit Class clsDBInteractionBase
  Implements ICommonDBAccess, IDisposable


#Region " Declaration of class members "

	''' General error code returned by the database 
	Protected m_iErrorCode As SqlInt32

	''' Reference to a shared sql connection object
	''' supplied by a corresponding connection provider.
	''' at runtime
	Protected m_scoMainConnection As SqlConnection

  ''' <summary>
  ''' True means this object created the connection, opens and closes it on each call and disposes
  ''' it. False means the connection belongs to the provider and is never closed or disposed here.
  ''' </summary>
  Protected m_bMainConnectionIsCreatedLocal As Boolean

  ''' Holds the reference to the ConnectionProvider
  ''' supplied at runtime (via cpMainConnectionProvider property)
  Protected m_cpMainConnectionProvider As clsConnectionProvider

  ''' Holds the connectionstring
  Private m_sConnectionString As String

  ''' <summary>
  ''' Lets the cleanup in Dispose run once. Later calls skip it.
  ''' </summary>
  Private m_bIsDisposed As Boolean


#End Region

#Region " Constructor "

  ''' <summary>
  ''' Initializes the member variables with default values.
  ''' </summary>
  Public Sub New()
    InitClass()
  End Sub


  ''' <summary>
  ''' Initializes database item relevant information and sets the
  ''' member variables with default values.
  ''' </summary>
  Private Sub InitClass()
    ' Create a the Sql database connection
    m_scoMainConnection = New SqlConnection
    ' Starts with an owned connection that has no connection string. sConnectionString must be
    ' set, or a provider assigned, before any data method runs.
    m_bMainConnectionIsCreatedLocal = True
    m_cpMainConnectionProvider = Nothing
    '
    ' Init the globally exported variables
    m_iErrorCode = New SqlInt32(0)
    '
    '
    ' Set the IsDisposed flag to false
    m_bIsDisposed = False
  End Sub


#End Region

#Region " Dispose Implementation "

  ''' <summary>
  ''' Public method, called by user code. It calls the dispose
  ''' overload providing a boolean clients can not use to specify
  ''' a dispose mode. Afterwards the garbage collecter is requested not
  ''' to call the finalizers of this object as with the next
  ''' statement done after this call all ressources are freed.
  ''' </summary>
  Public Overloads Sub Dispose() _
    Implements IDisposable.Dispose
    ' To make sure the ressources are freed in the correct
    ' order setting member variables is enforced here.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub


  ''' <summary>
  ''' Must/Should be overridden by derived classes. An
  ''' overriding method has to check the passed flag which
  ''' indicates the invokation state and release non resource
  ''' when TRUE or resources in both cases.
  ''' </summary>
  ''' <param name="bIsDisposing">Indicates the invocation
  ''' state of the Dispose call.</param>
  ''' <remarks>Setting of the isDisposing flag to true protects
  ''' the Dispose-methods of this hierarchy to being called repeatedly.
  ''' </remarks>
  Protected Overloads Overridable Sub Dispose(ByVal bIsDisposing As Boolean)
    ' Repeated calls do no cleanup.
    If Not m_bIsDisposed Then
      If bIsDisposing Then
        ' Check if we have created a local connectionobject 
        If m_bMainConnectionIsCreatedLocal Then
          'Yes, close it and release resource
          m_scoMainConnection.Close()
          ' Only an owned connection is disposed. A shared one stays usable by others through the
          ' provider.
          m_scoMainConnection.Dispose()
          m_bMainConnectionIsCreatedLocal = True
        End If
        ' Mark the shared provider object as disposed.
        m_cpMainConnectionProvider = Nothing
        ' Only the references are dropped. The provider and its connection stay with their owner.
        m_scoMainConnection = Nothing
      End If
    End If
    ' Set the dispose flag to mark the object disposed to 
    ' prevent correct repeated method calls.
    m_bIsDisposed = True
  End Sub


#End Region

#Region " Class Methods "

  ''' <summary>
  ''' Virtual method to insert data if inherited by outer world class
  ''' </summary>
  Public Overridable Function Insert() As Boolean _
    Implements ICommonDBAccess.Insert
    ' Derived classes override only the operations they support. The rest throw
    ' NotImplementedException.
    Throw New NotImplementedException

  End Function

  ''' <summary>
  ''' Virtual method to delete data if inherited by outer world class
  ''' </summary>
  Public Overridable Function Delete() As Boolean _
    Implements ICommonDBAccess.Delete
    Throw New NotImplementedException

  End Function

  ''' <summary>
  ''' Virtual method to update data if inherited by outer world class
  ''' </summary>
  Public Overridable Function Update() As Boolean _
    Implements ICommonDBAccess.Update
    Throw New NotImplementedException

  End Function

  ''' <summary>
  ''' Virtual method to select data if inherited by outer world class
  ''' </summary>
  Public Overridable Function SelectOne() As DataTable _
      Implements ICommonDBAccess.SelectOne
    Throw New NotImplementedException

  End Function

  ''' <summary>
  ''' Virtual method to select data if inherited by outer world class
  ''' </summary>
  Public Overridable Function SelectAll() As DataTable _
    Implements ICommonDBAccess.SelectAll
    Throw New NotImplementedException

  End Function

#End Region

#Region " Class properties "

  ''' <summary>
  ''' Allows to pass the connectionprovider which fills this
  ''' specific m_scoMainConnection property.
  ''' </summary>
  Public WriteOnly Property cpMainConnectionProvider() As clsConnectionProvider
    Set(ByVal cpConnectionPrvValue As clsConnectionProvider)
      'Enforce the hand over of a valid reference.
      If cpConnectionPrvValue Is Nothing Then
        ' Checked before the current connection is released, so passing Nothing leaves the object
        ' unchanged.
        Throw New System.ArgumentNullException("cpMainConnectionProvider", _
                                               "Nothing passed as value to this property which is not allowed.")
      End If
      'Handling of the connection
      ' A) release it when it has been created locally
      ' B) set it Nothing when it is a Reference

      ' Check if there was a local connection object. When there is one released it to prevent
      ' the unnecessary aquirement of a dbconnection for the lifetime of this component.
      If Not m_scoMainConnection Is Nothing Then
        ' An owned connection is closed and disposed so it is not held unused. A connection taken
        ' from an earlier provider is only dropped, never closed.
        If m_bMainConnectionIsCreatedLocal Then
          'Yes, close it and release resource
          m_scoMainConnection.Close()
          m_scoMainConnection.Dispose()
        End If
        ' The connection is oly a reference to a shared connection object
        ' Set it nothing.
        m_scoMainConnection = Nothing
      End If
      ' Store the reference to the connectionprovider object.
      m_cpMainConnectionProvider = cpConnectionPrvValue
      ' Store the reference to the sql connection too provided by the connectionprovider.
      m_scoMainConnection = m_cpMainConnectionProvider.scoDBConnection
      ' Remember that we are working with a shared connection
      ' and not a locally created one.
      m_bMainConnectionIsCreatedLocal = False
    End Set
  End Property

  ''' <summary>
  ''' Allows evaluation if any database error code has been returned
  ''' after a database access.
  ''' </summary>
  Public ReadOnly Property iErrorCode() As SqlInt32
    Get
      ' Written only after a procedure has run. If a call fails before that, the previous code
      ' remains.
      Return m_iErrorCode
    End Get
  End Property

  ''' <summary>
  ''' Allows setting and getting the conenctionstring by outer world.
  ''' </summary>
  Public Property sConnectionString() As String
    Get
      Return m_sConnectionString
    End Get
    Set(ByVal Value As String)
      m_sConnectionString = Value
      ' Writes to whichever connection is current. Once a provider is set, that is the shared
      ' connection, and SqlConnection refuses to change the string while it is open.
      m_scoMainConnection.ConnectionString = m_sConnectionString
    End Set
  End Property

#End Region

End Class
End Namespace
