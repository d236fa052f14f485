Namespace CurrencySeries.List
''' <summary>
''' Opening parameters for the currency-series list screen. Both flags default to False, so a new
''' instance reports no Spawn call and no request to show the filter.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    '''  Returns a boolean indicating if the screen has received it's initial call to Spawn(ISpawnParameters)
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Returns a boolean indicating if the screen has received it's initial call to Spawn and the filter should be set to visible
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
