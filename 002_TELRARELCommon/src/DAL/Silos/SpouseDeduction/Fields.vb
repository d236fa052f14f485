Namespace DAL.Silos.SpouseDeduction
''' <summary>
''' Column names read from usp_GetSpouseDeduction rows.
''' </summary>
Public Module Fields
    Public SPOUSEDEDUCTIONID As String = "SPOUSEDEDUCTIONID"
    Public SPOUSEDEDUCTIONNAME As String = "SPOUSEDEDUCTIONNAME"
End Module
End Namespace
