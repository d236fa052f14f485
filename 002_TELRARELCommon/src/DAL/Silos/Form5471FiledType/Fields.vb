' Column-name constants for Form5471FiledType result rows; ApplyLinq filters on FILEDTYPEID.
Namespace DAL.Silos.Form5471FiledType
    Public Module Fields
        Public FILEDTYPEID As String = "FILEDTYPEID"
        Public FILEDTYPENAME As String = "FILEDTYPENAME"
        Public ISYES As String = "ISYES"
        Public ISNO As String = "ISNO"
    End Module

End Namespace
