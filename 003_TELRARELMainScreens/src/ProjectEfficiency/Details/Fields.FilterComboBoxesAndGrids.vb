' Holds the filter combo boxes, their labels and the result grids of the project efficiency
' details as settable properties on Fields, so code holding a Fields instance can assign and read
' these controls.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Namespace ProjectEfficiency.Details
Partial Public Class Fields : Implements IFields

    Public Property ProjectEfficiency_ByProject_ProjectIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Each filter combo box here has a companion label property named with the _Label suffix.
    ''' </summary>
    Public Property ProjectEfficiency_ClientIDFilterComboBox As ComboBox
    Public Property ProjectEfficiency_ClientIDFilterComboBox_Label As Label
    Public Property ProjectEfficiency_ProjectIDFilterComboBox As ComboBox
    Public Property ProjectEfficiency_ProjectIDFilterComboBox_Label As Label
    Public Property ProjectEfficiency_TeamRoleIDFilterComboBox As ComboBox
    Public Property ProjectEfficiency_TeamRoleIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Like the other properties, each grid stays Nothing until something assigns it.
    ''' </summary>
    Public Property ProjectEfficiency_ByTeamMemberGrid As Grid
    Public Property ProjectEfficiency_ByClientGrid As Grid
    Public Property ProjectEfficiency_ByProjectGrid As Grid
    Public Property ProjectEfficiencyGrid As Grid

End Class
End Namespace
