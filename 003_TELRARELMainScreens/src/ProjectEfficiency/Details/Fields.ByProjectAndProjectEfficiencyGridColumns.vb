' Holds shared references to the grid column objects for two project-efficiency grids: one keyed
' by project and one keyed by project-efficiency record. Each grid gets its own Friend structure
' whose members are all Shared auto-properties typed as GridColumn. The structures have no
' instance state, so they act only as named groupings, and code anywhere in the assembly reads and
' writes the same single set of references. Every property starts as Nothing and stays so until
' some code assigns it, so anything reading a column must run after that assignment.
Option Explicit On
Option Strict On
Option Infer On


Imports RalnoRo.Common
Imports RalnoRo.WinForms.Interfaces

Namespace ProjectEfficiency.Details

        Partial Public Class Fields
            Implements IFields

#Region " Table Views / Columns "

#Region " ProjectEfficiency ByProject Grid Columns "
            ''' <summary>
            ''' Because every member is Shared, creating an instance of this structure gives access
            ''' to nothing extra; callers refer to the columns through the type name.
            ''' </summary>
            Friend Structure ProjectEfficiency_ByProjectGrid_Columns
                ''' <summary>
                ''' These six status-style columns repeat by name in the other structure. Each
                ''' structure still owns separate shared storage, so a column assigned here cannot
                ''' be reached through ProjectEfficiencyGrid_Columns.
                ''' </summary>
                Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

                ''' <summary>
                ''' The key columns for this grid stop at TeamMemberUID. Unlike the other structure,
                ''' it has no ProjectEfficiencyID or TeamRoleID, so it cannot address a single
                ''' project-efficiency record by these columns alone.
                ''' </summary>
                Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property IsComplete As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property IsNotComplete As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property OfficeID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property OfficeID_ServiceLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property ProjectID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property TeamMemberUID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property ProjectFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property ProjectComplexityName As RalnoRo.WinForms.Controls.Grids.GridColumn

                Public Shared Property OfficeID_ServiceLineName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property OfficeName As RalnoRo.WinForms.Controls.Grids.GridColumn

                Public Shared Property WorkflowTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property AssignedToWorkflowStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property CompletedDate As RalnoRo.WinForms.Controls.Grids.GridColumn

                ''' <summary>
                ''' PostSeparator115287 has the same GridColumn type as the data columns around it.
                ''' It sits between the workflow columns and the team-member columns.
                ''' </summary>
                Public Shared Property PostSeparator115287 As RalnoRo.WinForms.Controls.Grids.GridColumn

                Public Shared Property TeamMemberUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property JobTitleName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property JobTitleGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property UserGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property LocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property IsTeamMemberActive As RalnoRo.WinForms.Controls.Grids.GridColumn

                Public Shared Property PostSeparator127766 As RalnoRo.WinForms.Controls.Grids.GridColumn

                ''' <summary>
                ''' The three pending-hour columns are declared independently of the totals below.
                ''' Nothing here ties their values together, so any relation between them depends on
                ''' the code that fills the grid.
                ''' </summary>
                Public Shared Property TotalPendingWorkableUrgentEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property TotalPendingWorkableNonUrgentEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property TotalPendingNotWorkableEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn

                ''' <summary>
                ''' TotalPendingEfficiencyHours, TotalEfficiencyHours and TotalTimesheetHours each
                ''' have their own slot. Changing or removing one leaves the others untouched.
                ''' </summary>
                Public Shared Property TotalPendingEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property TotalEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property TotalTimesheetHours As RalnoRo.WinForms.Controls.Grids.GridColumn

                ''' <summary>
                ''' The edit-button column comes after all the hour columns. It is still just a
                ''' GridColumn reference, with no click handling declared here.
                ''' </summary>
                Public Shared Property EditProjectEfficiencyButton As RalnoRo.WinForms.Controls.Grids.GridColumn

            End Structure
#End Region

#Region " ProjectEfficiency Grid Columns "
            Partial Friend Structure ProjectEfficiencyGrid_Columns
                ''' <summary>
                ''' This structure is declared Partial, so its members can be split across several
                ''' declarations of the same structure. The status columns here are separate shared
                ''' properties from the same-named ones in ProjectEfficiency_ByProjectGrid_Columns.
                ''' </summary>
                Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

                Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property IsComplete As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property IsNotComplete As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property OfficeID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property OfficeID_ServiceLineID As RalnoRo.WinForms.Controls.Grids.GridColumn
                ''' <summary>
                ''' ProjectEfficiencyID and TeamRoleID appear only in this structure. This is where
                ''' the per-record grid differs in its key columns from the by-project grid.
                ''' </summary>
                Public Shared Property ProjectEfficiencyID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property ProjectID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property TeamMemberUID As RalnoRo.WinForms.Controls.Grids.GridColumn
                Public Shared Property TeamRoleID As RalnoRo.WinForms.Controls.Grids.GridColumn

            End Structure
#End Region

#End Region

        End Class

End Namespace
