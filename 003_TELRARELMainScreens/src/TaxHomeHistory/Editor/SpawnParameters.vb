' Carries the identifiers passed when the editor is opened and records whether any of them was
' supplied. Setting either ID to a value raises HasSpawnCallValue. Setting Nothing leaves the flag
' unchanged. HasVisibleFilterSpawnCallValue changes only by direct assignment.
Imports RalnoRo.WinForms.Interfaces
Namespace TaxHomeHistory.Editor
        Public Class SpawnParameters
            Implements ISpawnParameters

            Private _TaxHomeHistoryID As Integer? = Nothing
            Private _TaxReturnID As Integer? = Nothing

            Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
            Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Public Property TaxHomeHistoryID As Integer?
                Set(value As Integer?)
                    _TaxHomeHistoryID = value
                    ' The flag is never lowered here. Setting TaxReturnID to 12 and then to
                    ' Nothing leaves HasSpawnCallValue True.
                    If value.HasValue Then HasSpawnCallValue = True
                End Set
                Get
                    Return _TaxHomeHistoryID
                End Get
            End Property

            Public Property TaxReturnID As Integer?
                Set(value As Integer?)
                    _TaxReturnID = value
                    If value.HasValue Then HasSpawnCallValue = True
                End Set
                Get
                    Return _TaxReturnID
                End Get
            End Property

        End Class
    
End Namespace
