' Error-status enumeration whose single member, AllOk, has the value zero and so is its default.
Namespace BribeVik.edokadb
Public Enum LLBLError
    AllOk

End Enum
End Namespace
