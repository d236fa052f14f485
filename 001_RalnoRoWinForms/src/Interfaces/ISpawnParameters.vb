Namespace Interfaces
''' <summary>
''' What a screen is opened with (each screen's SpawnParameters class implements it).
''' </summary>
Public Interface ISpawnParameters
    ''' <summary>True once the caller has given a value (an id setter sets it).</summary>
    Property HasSpawnCallValue As Boolean
    ''' <summary>True when the given value shows in the filter panel; default filter values are then skipped.</summary>
    Property HasVisibleFilterSpawnCallValue As Boolean
End Interface
End Namespace
