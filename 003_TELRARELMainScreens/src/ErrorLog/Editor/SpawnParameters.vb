' Carries the error log record ID that the caller opens the editor for; the Configuration keeps it
' and DataBinder reads ErrorLogID on first load.
Namespace ErrorLog.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    Private _ErrorLogID As Integer? = Nothing
    Public Property ErrorLogID As Integer?
        Get
            Return _ErrorLogID
        End Get
        Set(value As Integer?)
            _ErrorLogID = value
            ' Setting Nothing leaves HasSpawnCallValue as it was.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property
End Class
End Namespace
