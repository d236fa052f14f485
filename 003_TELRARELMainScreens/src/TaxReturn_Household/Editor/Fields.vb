' Builds the controls for the household-outside-US editor screen: header labels, Close and Save
' buttons, an add-member button, a yes/no combo box with its label, and a grid of household
' members. All of this happens in the constructor. It first stores each grid column in the shared
' properties of Grid_Columns and then creates the grid from that structure's type. The Save and
' Add buttons, the combo box and its label, the grid and every captioned column are tied to the
' "TDO Submissions" security group. The remaining nullable properties start as Nothing.
Imports System.Drawing
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_Household.Editor
    ''' <summary>
    ''' Only the three header label properties are bound to IFields members through Implements
    ''' clauses; the other properties belong to this screen alone.
    ''' </summary>
    Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields
        Private ReadOnly _cfg As Configuration
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            ' The title caption is fixed here, but the subtitle gets only a font and a yellow
            ' colour and no caption, so it shows no text until one is assigned.
            Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Household Outside US"}
            Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Save and Add Household Member are both marked as data actions and given the security
            ' group, while Close gets neither here.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.Main_AddTaxHouseholdButton = New Button With {.Caption = "&Add Household Member", .Name = "AddTaxHousehold", .Height = 23, .IsDataAction = True}
            Me.Main_AddTaxHouseholdButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Unlike its label, the combo box also sets DesignPermissionType to Denied on top of
            ' the shared security group.
            Me.HouseholdYNAnswerIDComboBox = New ComboBox With {.Name = "HouseholdYNAnswerIDComboBox", .Height = 23}
            Me.HouseholdYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.HouseholdYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Denied
            Me.HouseholdYNAnswerIDComboBox_Label = New Label With {.Caption = "Non-Dependent Household Outside US?:"}
            Me.HouseholdYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Because the Grid_Columns properties are Shared, each new Fields instance replaces
            ' these column objects for every instance, and all instances see the most recently
            ' built set. The six bookkeeping columns for validity, change, deletion and error
            ' state are hidden text columns. Of these, only the error button column gets a width
            ' (21) and is pinned left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The three id columns are numeric and hidden. TaxHouseholdID's field name is also
            ' passed to the grid below as its key field.
            Grid_Columns.TaxHouseholdID = New GridColumn(TaxHousehold_List.Fields.TAXHOUSEHOLDID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New GridColumn(TaxHousehold_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TaxHousehold_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible text columns take their field names from TaxHousehold_List.Fields and
            ' have a caption, PermissionType.Allowed and the security group. The number in the
            ' eleventh argument differs per column: 25 here, 50 for each name column, 100 for
            ' Relationship and 20 for Status.
            Grid_Columns.TSJTypeName = New GridColumn(TaxHousehold_List.Fields.TSJTYPENAME, ColumnType.Text, "Household Member of", Nothing, PinnedColumnPosition.None, PermissionType.Allowed, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FirstName = New GridColumn(TaxHousehold_List.Fields.FIRSTNAME, ColumnType.Text, "First Name", Nothing, PinnedColumnPosition.None, PermissionType.Allowed, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LastName = New GridColumn(TaxHousehold_List.Fields.LASTNAME, ColumnType.Text, "Last Name", Nothing, PinnedColumnPosition.None, PermissionType.Allowed, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompositeRelationshipText = New GridColumn(TaxHousehold_List.Fields.COMPOSITERELATIONSHIPTEXT, ColumnType.Text, "Relationship", Nothing, PinnedColumnPosition.None, PermissionType.Allowed, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only visible numeric column: width 60, right aligned, with two "n0"
            ' format strings. In .NET, "n0" shows a number with group separators and no decimals,
            ' so under an English culture 1234.6 is shown as 1,235.
            Grid_Columns.HouseholdDays = New GridColumn(TaxHousehold_List.Fields.HOUSEHOLDDAYS, ColumnType.Numeric, "No of Days", 60, PinnedColumnPosition.None, PermissionType.Allowed, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The separator, Status and the edit button are the three columns pinned right, so
            ' they stay at the right edge while the rest scroll. The separator is 5 wide and its
            ' name is not a TaxHousehold_List field.
            Grid_Columns.PreSeparator122714 = New GridColumn("PreSeparator122714", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Allowed, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.QuestionStatusName = New GridColumn(TaxHousehold_List.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.Allowed, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The edit column is a button captioned ">>", 29 wide, with PermissionType.Denied. It
            ' is the only column that passes True as its seventh argument.
            Grid_Columns.EditTaxHouseholdButton = New GridColumn("GRID_EDITTAXHOUSEHOLDBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Denied, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid is built last, after every Grid_Columns property has been set. It receives
            ' the structure's type rather than the column objects, along with TAXHOUSEHOLDID as
            ' the key field, PermissionType.Denied and the same security group.
            Grid = New Grid("Grid", GetType(Grid_Columns), TaxHousehold_List.Fields.TAXHOUSEHOLDID, PermissionType.Denied, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor never creates this label, so it stays Nothing unless something assigns
        ''' it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' This is the only property with a non-Nothing default; the value can still be overwritten
        ''' through the setter.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4827
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property Main_AddTaxHouseholdButton As Button
        ''' <summary>
        ''' These context values start as Nothing and are not assigned anywhere in this class, so
        ''' code reading them must handle Nothing.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property HasTaxHousehold As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property HouseholdYNAnswerIDComboBox_Label As Label
        Public Property HouseholdYNAnswerIDComboBox As ComboBox
        Public Property Grid As Grid

        ''' <summary>
        ''' The structure has only Shared members and is never instantiated here. It serves as a
        ''' named holder for the column definitions, and its type is what the grid constructor
        ''' receives.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property TaxHouseholdID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property FirstName As GridColumn
            Public Shared Property LastName As GridColumn
            Public Shared Property CompositeRelationshipText As GridColumn
            Public Shared Property HouseholdDays As GridColumn
            ''' <summary>
            ''' The separator gets a name of its own because it has no data field to use.
            ''' </summary>
            Public Shared Property PreSeparator122714 As GridColumn
            Public Shared Property QuestionStatusName As GridColumn
            ''' <summary>
            ''' Its column name is the literal "GRID_EDITTAXHOUSEHOLDBUTTON", not a
            ''' TaxHousehold_List field, because the button column carries no data.
            ''' </summary>
            Public Shared Property EditTaxHouseholdButton As GridColumn
        End Structure
    End Class
End Namespace
