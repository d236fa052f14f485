Imports RalnoRo.WinForms.Interfaces

Namespace TemplateFile.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TemplateFileID As Integer? = Nothing
    ''' <summary>
    ''' Nothing opens the editor for a new template file; a value opens that one.
    ''' </summary>
    Public Property TemplateFileID As Integer?
        Get
            Return _TemplateFileID
        End Get
        Set(value As Integer?)
            _TemplateFileID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
