Namespace Helpers
''' <summary>Colours the screens give grid cells.</summary>
Public NotInheritable Class ColorConstants
    ''' <summary>Back colour of a cell that cannot be edited (Grid.DisabledCellColor's default).</summary>
    Public Shared ReadOnly DISABLEDCELLCOLOR_READONLY As Color = SystemColors.Control
End Class
End Namespace
