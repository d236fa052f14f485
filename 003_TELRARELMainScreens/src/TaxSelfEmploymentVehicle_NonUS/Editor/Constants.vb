Namespace TaxSelfEmploymentVehicle_NonUS.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key; the vehicle button keys live in TaxReturn_NonUSSelfEmploymentVehicle.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
