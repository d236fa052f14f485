' Supplies an ISpawnParameters implementation whose two Boolean flags start False and change only
' when a caller sets them.
Imports TELRAREL.Main
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Extensions

Namespace DBCaptionKeyword.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

#Region " Characteristics "
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Set independently of HasSpawnCallValue; neither property changes the other.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

    End Class

End Namespace
