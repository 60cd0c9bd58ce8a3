' Declares a data-access contract of three writes that return success flags and two reads that
' return DataTables.
Namespace BribeVik.edokadb
Public Interface ICommonDBAccess
    Function Insert() As Boolean
    Function Update() As Boolean
    Function Delete() As Boolean
    Function SelectOne() As DataTable
    Function SelectAll() As DataTable
End Interface
End Namespace
