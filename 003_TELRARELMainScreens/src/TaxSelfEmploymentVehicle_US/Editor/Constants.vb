Namespace TaxSelfEmploymentVehicle_US.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key; the vehicle button keys live in TaxReturn_USSelfEmploymentVehicle.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
