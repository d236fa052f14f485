Imports RalnoRo.WinForms.Interfaces

Namespace TaxThreshold.List
''' <summary>
''' SpawnParameters for the TaxThreshold.List screen.
''' Automatically implements public properties for all ParamsMetaData entries for 
''' loading and running the TaxThreshold.List screen.
''' </summary>
''' <remarks>
''' This class is accessed from outside the screen - to spawn the screen with the defined parameters - and
''' from inside the screen - to access the parameters to load and maintain the data.
''' </remarks>
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Both flags start False, so nothing counts as passed in until a caller sets them.
    ''' </summary>
    Public Sub New()

        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False

    End Sub

    ''' <summary>
    ''' Implemented through ISpawnParameters, so code outside the screen reads these flags without
    ''' knowing this class.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
