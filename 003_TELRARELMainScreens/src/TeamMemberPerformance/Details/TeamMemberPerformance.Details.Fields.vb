' Declares three partial structures of Shared GridColumn properties, one structure per grid, so
' that each grid column can be reached by a typed name such as
' ProjectEfficiencyGrid_Columns.ClientName.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces


Namespace TeamMemberPerformance.Details
	Partial Public Class Fields
		Implements IFields

#Region " Grid Columns "
		Partial Friend Structure ProjectEfficiency_ByTeamMemberGrid_Columns

			''' <summary>
			''' These Shared auto-properties have no initializer, so each stays Nothing until
			''' something assigns it. Being Shared, each holds one value per structure type that
			''' every Fields instance sees, and a later assignment replaces the value for every
			''' reader.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property IsTeamMemberActive As GridColumn

			Public Shared Property TeamMemberUID As GridColumn
			Public Shared Property TeamMemberUserDisplayName As GridColumn
			Public Shared Property JobTitleName As GridColumn
			Public Shared Property JobTitleGroupName As GridColumn
			Public Shared Property TargetEfficiencyHours As GridColumn
			Public Shared Property UserGroupName As GridColumn
			Public Shared Property LocationName As GridColumn

			''' <summary>
			''' This separator slot has the same GridColumn type as the data columns. Its numeric
			''' suffix is part of the name and keeps the separators in ProjectEfficiencyGrid_Columns
			''' distinct from one another.
			''' </summary>
			Public Shared Property PostSeparator115518 As GridColumn

			Public Shared Property TotalPendingWorkableUrgentEfficiencyHours As GridColumn
			Public Shared Property TotalPendingWorkableNonUrgentEfficiencyHours As GridColumn
			Public Shared Property TotalPendingNotWorkableEfficiencyHours As GridColumn
			Public Shared Property TotalPendingEfficiencyHours As GridColumn
			Public Shared Property TotalEfficiencyHours As GridColumn
			Public Shared Property AveragePeerGroupEfficiencyHours As GridColumn

			Public Shared Property TotalTimesheetHours As GridColumn

		End Structure

		Partial Friend Structure TimesheetKPI_SummaryGrid_Columns

			''' <summary>
			''' This structure repeats the same six status column names as the first one, but they
			''' are separate properties, so assigning one structure's COLUMN_ISVALID leaves the
			''' others unchanged.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' TeamMemberUID is declared in all three structures, and each declaration is an
			''' independent slot.
			''' </summary>
			Public Shared Property TeamMemberUID As GridColumn
			Public Shared Property TeamMemberUserDisplayName As GridColumn

			Public Shared Property PostSeparator115492 As GridColumn

			''' <summary>
			''' The day counts and percentages are only column slots here; nothing in this file
			''' relates CompliantTimesheetDays, NonCompliantTimesheetDays and TotalTimesheetDays to
			''' one another.
			''' </summary>
			Public Shared Property CompliantTimesheetDays As GridColumn
			Public Shared Property NonCompliantTimesheetDays As GridColumn
			Public Shared Property TotalTimesheetDays As GridColumn
			Public Shared Property CompliantTimesheetPercent As GridColumn
			Public Shared Property PeerGroupCompliantTimesheetPercent As GridColumn

		End Structure


		Partial Friend Structure ProjectEfficiencyGrid_Columns

			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' The ID columns sit ahead of the display-name columns in declaration order. Grid
			''' order is not set here, because these properties carry no position.
			''' </summary>
			Public Shared Property ClientID As GridColumn
			Public Shared Property ProjectEfficiencyID As GridColumn
			Public Shared Property ProjectID As GridColumn
			Public Shared Property TeamMemberUID As GridColumn
			Public Shared Property TeamRoleID As GridColumn

			Public Shared Property ClientName As GridColumn
			Public Shared Property ProjectFullName As GridColumn
			Public Shared Property ProjectComplexityName As GridColumn
			Public Shared Property OfficeID_ServiceLineName As GridColumn
			Public Shared Property OfficeName As GridColumn
			Public Shared Property WorkflowTypeName As GridColumn
			Public Shared Property AssignedToWorkflowStatusName As GridColumn
			Public Shared Property CompletedDate As GridColumn

			Public Shared Property PostSeparator120666 As GridColumn

			Public Shared Property TeamRoleName As GridColumn

			Public Shared Property PostSeparator120688 As GridColumn

			Public Shared Property TaxYearCount As GridColumn
			Public Shared Property FormQty As GridColumn
			Public Shared Property EfficiencyHours As GridColumn

			Public Shared Property PostSeparator120668 As GridColumn

			''' <summary>
			''' The pending and completed hour slots mirror the Total* columns of
			''' ProjectEfficiency_ByTeamMemberGrid_Columns by name, but nothing in this file links
			''' them.
			''' </summary>
			Public Shared Property PendingWorkableUrgentEfficiencyHours As GridColumn
			Public Shared Property PendingWorkableNonUrgentEfficiencyHours As GridColumn
			Public Shared Property PendingNotWorkableEfficiencyHours As GridColumn
			Public Shared Property CompletedEfficiencyHours As GridColumn

			''' <summary>
			''' OverrideEfficiencyHours and CompositeEfficiencyHours are plain GridColumn slots, and
			''' no value or formula for either is defined in this file.
			''' </summary>
			Public Shared Property OverrideEfficiencyHours As GridColumn
			Public Shared Property CompositeEfficiencyHours As GridColumn

		End Structure


#End Region

	End Class
End Namespace
