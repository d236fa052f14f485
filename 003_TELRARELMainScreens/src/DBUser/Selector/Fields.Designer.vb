Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Security

Namespace DBUser.Selector

    Public Class Fields
        Implements IFields

#Region "Properties"

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property MainClearButton As Button
        Public Property MainCancelButton As Button
        Public Property HasFiltersChanged As Boolean
        Public Property SearchTextBox_Label As Label
        Public Property SearchTextBox As NonMaskedTextBox
        Public Property DBUserID As Integer? = Nothing
        Public Property DisplayName As String = Nothing
        Public Property Main_ProjectIDFilter As Integer?
        Public Property Main_TeamRoleIDFilter As Integer?
        Public Property Main_IsActiveFilter As Boolean
        Public Property Grid As Grid
        Public Property Grid_Label As Label

#End Region

        Public Sub New(configuration As Configuration)
            MyBase.New()

            ' Main Header
            HeaderPanelTitleLabel = New Label() With {
    .Font = StyleHelper.GetFont(14, False, False),
    .ForeColor = Color.White,
    .Caption = "Select User"
}
            HeaderPanelSubTitleLabel = New Label() With {
    .Font = StyleHelper.GetFont(12, False, False),
    .ForeColor = Color.Yellow
}
            ' Buttons
            MainCancelButton = New Button() With {
    .Caption = "&Cancel",
    .DefaultTabStop = False
}
            MainClearButton = New Button() With {
    .Caption = "C&lear",
    .DefaultTabStop = False
}
            ' SearchTextBox
            SearchTextBox_Label = New Label() With {
    .Caption = "Search:"
}
            SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
            SearchTextBox = New NonMaskedTextBox() With {
    .Name = "SearchTextBox"
}
            SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
            ' Grid Columns
            Grid_Columns.DBUserID = New GridColumn(DBUser_Search.Fields.DBUSERID, ColumnType.Number, Nothing, Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsActive = New GridColumn(DBUser_Search.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProjectID = New GridColumn(DBUser_Search.Fields.PROJECTID, ColumnType.Number, Nothing, Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TeamRoleID = New GridColumn(DBUser_Search.Fields.TEAMROLEID, ColumnType.Number, Nothing, Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(DBUser_Search.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DisplayName = New GridColumn(DBUser_Search.Fields.DISPLAYNAME, ColumnType.Text, "User", Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostSeparator111942 = New GridColumn("PostSeparator111942", ColumnType.Separator, Nothing, 5, Global.Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssignToTeamRoleName = New GridColumn(DBUser_Search.Fields.ASSIGNTOTEAMROLENAME, ColumnType.Text, "Team" & vbCrLf & "Role", Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MaxProjectComplexityName = New GridColumn(DBUser_Search.Fields.MAXPROJECTCOMPLEXITYNAME, ColumnType.Text, "Max" & vbCrLf & "Complexity", Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PostSeparator111960 = New GridColumn("PostSeparator111960", ColumnType.Separator, Nothing, 5, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.NextWorkingDate = New GridColumn(DBUser_Search.Fields.NEXTWORKINGDATE, ColumnType.Text, "Next Day" & vbCrLf & "at Work", 120, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", Nothing, Nothing)
            Grid_Columns.IsWorkingTomorrowAndNotAssigned = New GridColumn(DBUser_Search.Fields.ISWORKINGTOMORROWANDNOTASSIGNED, ColumnType.CheckBox, "Working Tomorrow" & vbCrLf & "and Req Projects?", 60, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssignedEfficiencyHours = New GridColumn(DBUser_Search.Fields.ASSIGNEDEFFICIENCYHOURS, ColumnType.Number, "Assigned" & vbCrLf & "Hours", 90, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", Nothing, Nothing)
            Grid_Columns.AssignedUrgentHours = New GridColumn(DBUser_Search.Fields.ASSIGNEDURGENTHOURS, ColumnType.Number, "Assigned Hours" & vbCrLf & "Urgent/Overdue", 90, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", Nothing, Nothing)
            Grid_Columns.TotalWorkingHours = New GridColumn(DBUser_Search.Fields.TOTALWORKINGHOURS, ColumnType.Number, "Working" & vbCrLf & "Hours", 90, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", Nothing, Nothing)
            Grid_Columns.AssignedEfficiencyHoursPercent = New GridColumn(DBUser_Search.Fields.ASSIGNEDEFFICIENCYHOURSPERCENT, ColumnType.Number, "Capacity" & vbCrLf & "(%)", 90, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", Nothing, Nothing)
            Grid_Columns.PostSeparator113249 = New GridColumn("PostSeparator113249", ColumnType.Separator, Nothing, 5, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssignedProjectCount = New GridColumn(DBUser_Search.Fields.ASSIGNEDPROJECTCOUNT, ColumnType.Number, "Projects" & vbCrLf & "Assigned", 60, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", Nothing, Nothing)
            Grid_Columns.AssignedAtRiskProjectCount = New GridColumn(DBUser_Search.Fields.ASSIGNEDATRISKPROJECTCOUNT, ColumnType.Number, "Projects" & vbCrLf & "At Risk", 60, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", Nothing, Nothing)
            Grid_Columns.PostSeparator113247 = New GridColumn("PostSeparator113247", ColumnType.Separator, Nothing, 5, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TargetWorkloadPercent = New GridColumn(DBUser_Search.Fields.TARGETWORKLOADPERCENT, ColumnType.Number, "Target" & vbCrLf & "(%)", 90, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", Nothing, Nothing)
            Grid_Columns.TeamRoleWorkloadPercent = New GridColumn(DBUser_Search.Fields.TEAMROLEWORKLOADPERCENT, ColumnType.Number, "Current" & vbCrLf & "(%)", 90, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", Nothing, Nothing)
            Grid_Columns.PostSeparator113257 = New GridColumn("PostSeparator113257", ColumnType.Separator, Nothing, 5, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationName = New GridColumn(DBUser_Search.Fields.LOCATIONNAME, ColumnType.Text, "Work Location", Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PreSeparator112003 = New GridColumn("PreSeparator112003", ColumnType.Separator, Nothing, 5, Global.Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DBUserRankName = New GridColumn(DBUser_Search.Fields.DBUSERRANKNAME, ColumnType.Text, "Rank", Nothing, Global.Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Select User Details", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SelectButton = New GridColumn("GRID_SELECTBUTTON", ColumnType.Button, "Select", 55, Global.Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid = New Grid("Grid", GetType(Grid_Columns), DBUser_Search.Fields.DBUSERID, PermissionType.Full, False, False, True, False, True, False, "Universal Full Access", False, Nothing, Nothing, Nothing, False, False)
        End Sub

        Friend Structure Grid_Columns
            Public Shared Property DBUserID As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property ProjectID As GridColumn
            Public Shared Property TeamRoleID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property DisplayName As GridColumn
            Public Shared Property PostSeparator111942 As GridColumn
            Public Shared Property AssignToTeamRoleName As GridColumn
            Public Shared Property MaxProjectComplexityName As GridColumn
            Public Shared Property PostSeparator111960 As GridColumn
            Public Shared Property NextWorkingDate As GridColumn
            Public Shared Property IsWorkingTomorrowAndNotAssigned As GridColumn
            Public Shared Property AssignedEfficiencyHours As GridColumn
            Public Shared Property AssignedUrgentHours As GridColumn
            Public Shared Property TotalWorkingHours As GridColumn
            Public Shared Property AssignedEfficiencyHoursPercent As GridColumn
            Public Shared Property PostSeparator113249 As GridColumn
            Public Shared Property AssignedProjectCount As GridColumn
            Public Shared Property AssignedAtRiskProjectCount As GridColumn
            Public Shared Property PostSeparator113247 As GridColumn
            Public Shared Property TargetWorkloadPercent As GridColumn
            Public Shared Property TeamRoleWorkloadPercent As GridColumn
            Public Shared Property PostSeparator113257 As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property PreSeparator112003 As GridColumn
            Public Shared Property DBUserRankName As GridColumn
            Public Shared Property SelectButton As GridColumn
        End Structure

    End Class

End Namespace
