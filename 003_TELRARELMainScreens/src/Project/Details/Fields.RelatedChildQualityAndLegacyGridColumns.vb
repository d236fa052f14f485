' Holds, per grid, one slot for each of its GridColumn objects, grouped into nested structures
' named after the grid, so code can reach a column by name instead of by index. Every slot is a
' Shared auto-property, so each slot has one value per application domain that all Fields
' instances share. Each slot reads Nothing until something assigns it. If two screens build the
' same grid, the later assignment replaces the earlier one for both.
Namespace Project.Details

Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Grid Columns "


    ' Foreign Key Grid Column Structures
#Region "Project_RelatedGrid_Columns"
    Partial Friend Structure Project_RelatedGrid_Columns

	''' <summary>
	''' The related grid holds only lookup name columns and an edit button. It has none of the six
	''' COLUMN_ row-state columns that the other grids start with.
	''' </summary>
	Shared Property AssignedToWorkflowStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property AssignedToUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

    ''' <summary>
    ''' The button column is a separate slot from the same-named one in Project_ChildGrid_Columns.
    ''' Setting one never sets the other.
    ''' </summary>
    Shared Property EditProjectButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure
#End Region

#Region "Project_ChildGrid_Columns"
    Friend Structure Project_ChildGrid_Columns

	''' <summary>
	''' The same six COLUMN_ slots, in this order, open the child, quality and legacy grids. Keep
	''' that order when adding a grid of the same kind.
	''' </summary>
	Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
	''' <summary>
	''' The child grid keeps both ParentProjectID and ProjectID, so a row carries its own key and
	''' the key of the project above it.
	''' </summary>
	Shared Property ParentProjectID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property TaxYearText As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectTypeCode As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectName As RalnoRo.WinForms.Controls.Grids.GridColumn
	''' <summary>
	''' These three names repeat the related grid's slots, but they are distinct Shared properties
	''' of a different structure, each with its own value.
	''' </summary>
	Shared Property AssignedToWorkflowStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property AssignedToUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

    Shared Property EditProjectButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure
#End Region

#Region "ProjectQualityGrid_Columns"
    Friend Structure ProjectQualityGrid_Columns

	Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
	''' <summary>
	''' CanEditProjectQuality is held as a grid column like the data fields, so it sits in the row's
	''' column set alongside them.
	''' </summary>
	Shared Property CanEditProjectQuality As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property IsNotRequired As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property IsToDo As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectQualityID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property TeamMemberUID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property TeamRoleID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property TeamRoleName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property TeamMemberUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
	''' <summary>
	''' PostSeparator118485 and PreSeparator118489 are ordinary GridColumn slots like their
	''' neighbours, and are used by their names as written.
	''' </summary>
	Shared Property PostSeparator118485 As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property JobTitleGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property CompositeWorkQualityRatingText As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property CompositePaperQualityRatingText As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property CompositeCommsQualityRatingText As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property CompositeShortAssessmentNotes As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property CompletedUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property CompletedDateTime As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property PreSeparator118489 As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property QualityTeamRoleName As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property CompositeEfficiencyHours As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property ProjectQualityStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

    ''' <summary>
    ''' The quality grid has two button-style slots, an edit button and GridDropdownButton. Each
    ''' must be assigned on its own.
    ''' </summary>
    Shared Property EditProjectQualityButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure
#End Region

#End Region

#Region "LegacyProjectGrid_Columns"
    Partial Friend Structure LegacyProjectGrid_Columns

	''' <summary>
	''' The legacy grid opens with the same six COLUMN_ slots as the other editable grids.
	''' </summary>
	Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
	''' <summary>
	''' Apart from the six state slots, the legacy grid declares only these two key columns.
	''' </summary>
	Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
	Shared Property LegacyProjectID As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure
#End Region


End Class

End Namespace
