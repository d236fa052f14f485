Namespace DAL.Silos.ResidenceStatus
''' <summary>
''' Column names read from usp_GetResidenceStatus rows.
''' </summary>
Public Module Fields
    Public RESIDENCESTATUSID As String = "RESIDENCESTATUSID"
    Public RESIDENCESTATUSNAME As String = "RESIDENCESTATUSNAME"
End Module
End Namespace
