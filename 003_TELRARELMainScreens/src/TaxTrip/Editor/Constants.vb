Namespace TaxTrip.Editor

Module Constants 'Global to the Form

    ''' <summary>
    ''' Main tab key only; the trip button keys live in TaxReturn_USTravel.
    ''' </summary>
    Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
