' Declares the project efficiency grid's columns as shared GridColumn properties on a nested
' structure of the partial Fields class, one property for each data, button or separator column.
' Because the properties are Shared, they belong to the type rather than to any Fields instance.
' Every form therefore sees the same column objects, and assigning one from anywhere replaces it
' for all.
Namespace ProjectEfficiency.Details
Partial Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields


  Partial Friend Structure ProjectEfficiencyGrid_Columns

    ''' <summary>
    ''' None of these auto-properties has an initializer, so each reads as Nothing until code
    ''' assigns it. Anything that reads a column before the grid is set up must allow for Nothing.
    ''' </summary>
    Public Shared Property EditProjectButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property EditProjectEfficiencyButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProjectFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ProjectComplexityName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property OfficeID_ServiceLineName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property OfficeName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property WorkflowTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property AssignedToWorkflowStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property CompletedDate As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' Separator entries are typed as GridColumn like the data columns, so they are stored and
    ''' looked up the same way as the columns around them.
    ''' </summary>
    Public Shared Property PostSeparator115203 As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TeamRoleName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TeamMemberUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property JobTitleName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property JobTitleGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property UserGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property LocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property IsTeamMemberActive As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator127763 As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property TaxYearCount As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property FormQty As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property EfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PostSeparator115205 As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PendingWorkableUrgentEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PendingWorkableNonUrgentEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property PendingNotWorkableEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property CompletedEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property ShortNotes As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property Notes As RalnoRo.WinForms.Controls.Grids.GridColumn
    ''' <summary>
    ''' This is the only separator with the Pre prefix; the two hour columns declared after it are
    ''' reached through their own properties, like every other column here.
    ''' </summary>
    Public Shared Property PreSeparator115213 As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property OverrideEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
    Public Shared Property CompositeEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn

  End Structure


End Class
End Namespace
