' Declares column slots for two grids under the project efficiency details namespace, one listing
' team members and one listing clients, as Shared GridColumn properties grouped in two structures
' inside the partial Fields class. The structures hold no instance data and serve only as named
' containers, so each property is one value shared across every Fields instance. Each property is
' Nothing until code assigns it a GridColumn.
Option Strict On
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Screens

Imports TELRAREL
Imports TELRAREL.DTO
Imports TELRAREL.Enums

Namespace ProjectEfficiency.Details
    Partial Public Class Fields
        Implements IFields

#Region "Field Structures"
        ''' <summary>
        ''' Team member grid layout; Friend limits access to this assembly, and because the members
        ''' are Shared, reading them needs no instance of the structure.
        ''' </summary>
        Friend Structure ProjectEfficiency_ByTeamMemberGrid_Columns
            ''' <summary>
            ''' The six upper-case COLUMN_ entries recur unchanged in the client grid structure,
            ''' giving both grids the same set of row state and error columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' IsComplete and IsNotComplete come as a pair here and in the client grid.
            ''' </summary>
            Public Shared Property IsComplete As GridColumn
            Public Shared Property IsNotComplete As GridColumn

            ''' <summary>
            ''' Identifier columns sit before the names they pair with, such as JobTitleGroupID with
            ''' JobTitleGroupName.
            ''' </summary>
            Public Shared Property JobTitleGroupID As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property OfficeID As GridColumn
            Public Shared Property OfficeID_ServiceLineID As GridColumn
            Public Shared Property ParentUserGroupID As GridColumn
            Public Shared Property TeamMemberUID As GridColumn
            Public Shared Property TeamMemberUserDisplayName As GridColumn
            Public Shared Property JobTitleName As GridColumn
            Public Shared Property JobTitleGroupName As GridColumn
            ''' <summary>
            ''' TargetEfficiencyHours exists only in this grid; the client grid declares no
            ''' counterpart.
            ''' </summary>
            Public Shared Property TargetEfficiencyHours As GridColumn
            Public Shared Property UserGroupName As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property IsTeamMemberActive As GridColumn

            ''' <summary>
            ''' This grid has a single PostSeparator column, placed between the team member details
            ''' and the hour totals.
            ''' </summary>
            Public Shared Property PostSeparator127768 As GridColumn

            ''' <summary>
            ''' The four pending hour columns appear in the same order in both grids, with
            ''' TotalPendingEfficiencyHours last.
            ''' </summary>
            Public Shared Property TotalPendingWorkableUrgentEfficiencyHours As GridColumn
            Public Shared Property TotalPendingWorkableNonUrgentEfficiencyHours As GridColumn
            Public Shared Property TotalPendingNotWorkableEfficiencyHours As GridColumn
            Public Shared Property TotalPendingEfficiencyHours As GridColumn

            Public Shared Property TotalEfficiencyHours As GridColumn
            ''' <summary>
            ''' AveragePeerGroupEfficiencyHours is the other column found only in the team member
            ''' grid.
            ''' </summary>
            Public Shared Property AveragePeerGroupEfficiencyHours As GridColumn
            Public Shared Property TotalTimesheetHours As GridColumn

            ''' <summary>
            ''' Declared last in both structures.
            ''' </summary>
            Public Shared Property EditProjectEfficiencyButton As GridColumn
        End Structure

        ''' <summary>
        ''' Client grid layout; it opens with ClientID and ClientName ahead of the team member
        ''' fields, and has no TargetEfficiencyHours or AveragePeerGroupEfficiencyHours.
        ''' </summary>
        Friend Structure ProjectEfficiency_ByClientGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientID As GridColumn
            Public Shared Property IsComplete As GridColumn
            Public Shared Property IsNotComplete As GridColumn
            Public Shared Property JobTitleGroupID As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property OfficeID As GridColumn
            Public Shared Property OfficeID_ServiceLineID As GridColumn
            Public Shared Property ParentUserGroupID As GridColumn
            Public Shared Property TeamMemberUID As GridColumn
            Public Shared Property ClientName As GridColumn

            ''' <summary>
            ''' First of two separators in this grid, splitting the client columns from the team
            ''' member columns that follow.
            ''' </summary>
            Public Shared Property PostSeparator115368 As GridColumn

            Public Shared Property TeamMemberUserDisplayName As GridColumn
            Public Shared Property JobTitleName As GridColumn
            Public Shared Property JobTitleGroupName As GridColumn
            Public Shared Property UserGroupName As GridColumn
            Public Shared Property LocationName As GridColumn
            Public Shared Property IsTeamMemberActive As GridColumn

            ''' <summary>
            ''' Second separator, placed before the hour totals as in the team member grid.
            ''' </summary>
            Public Shared Property PostSeparator127765 As GridColumn

            Public Shared Property TotalPendingWorkableUrgentEfficiencyHours As GridColumn
            Public Shared Property TotalPendingWorkableNonUrgentEfficiencyHours As GridColumn
            Public Shared Property TotalPendingNotWorkableEfficiencyHours As GridColumn
            Public Shared Property TotalPendingEfficiencyHours As GridColumn

            Public Shared Property TotalEfficiencyHours As GridColumn
            ''' <summary>
            ''' Without the peer group average, TotalTimesheetHours directly follows
            ''' TotalEfficiencyHours here.
            ''' </summary>
            Public Shared Property TotalTimesheetHours As GridColumn

            Public Shared Property EditProjectEfficiencyButton As GridColumn
        End Structure

#End Region
    End Class
End Namespace
