Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>
''' Issues 26 and 27 walked again in the running program: what the walk found still failing.
''' </summary>
Public Class PracticeWalkTests
    ' Project Type Details' efficiency hours: an editor grid whose columns are declared read-only.
    Private Structure Efficiency_Columns
        Public Shared Property EfficiencyID As GridColumn
        Public Shared Property Hours As GridColumn
    End Structure

    ''' <summary>
    ''' Project Type Details locks one grid (Modal) while the other is edited; a row added from the
    ''' locked grid's new-row line was saved blank, as a locked grid counts as valid.
    ''' </summary>
    <Fact>
    Public Sub Grid_LockedByTheScreen_OffersNoNewRowLine()
        Efficiency_Columns.EfficiencyID = New GridColumn("EFFICIENCYID", ColumnType.Key)
        Efficiency_Columns.Hours = New GridColumn("HOURS", ColumnType.NumericTextBox, "Hours", 90, PinnedColumnPosition.None, PermissionType.ReadOnly)
        Using grid As New Grid("Grid", GetType(Efficiency_Columns), "EFFICIENCYID", PermissionType.ReadOnly, isEditable:=True, isEditorGrid:=True)
            Dim data As New DataTable
            data.Columns.Add("EFFICIENCYID", GetType(Integer))
            data.Columns.Add("HOURS", GetType(Decimal))
            grid.IsInsertable = True
            grid.RefreshGrid(data, Nothing)
            grid.ControlPermissions.RuntimePermissionType = PermissionType.Allow
            grid.ControlPermissions.ApplyPermissionType()
            Dim view = grid.Controls.OfType(Of DataGridView).Single
            Assert.True(view.AllowUserToAddRows)

            grid.ControlPermissions.ModalPermissionType = PermissionType.Modal
            grid.ControlPermissions.ApplyPermissionType()
            Assert.False(view.AllowUserToAddRows)

            grid.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            grid.ControlPermissions.ApplyPermissionType()
            Assert.True(view.AllowUserToAddRows)
        End Using
    End Sub
End Class
