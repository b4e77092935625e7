' Stand-in for the enums of the ADODB type library (ADO 2.x, a COM library not available here),
' with the members the program uses and ADO's own values.
Namespace Global.ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockPessimistic = 2
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum SchemaEnum
        adSchemaTables = 20
    End Enum

    Public Enum SearchDirectionEnum
        adSearchForward = 1
    End Enum

    Public Enum AffectEnum
        adAffectCurrent = 1
    End Enum

    Public Enum FilterGroupEnum
        adFilterNone = 0
    End Enum

End Namespace
