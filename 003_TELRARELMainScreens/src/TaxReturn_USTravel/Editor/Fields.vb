' Builds the controls and grid columns for a screen that lists a client's trips back to the US.
' Each property carries an IFieldProperty attribute, and SpecialPurpose marks the roles of panel
' title, save, cancel, key and main grid. The constructor creates the header labels, the buttons,
' the yes/no combo box and its label, then fills the Shared Grid_Columns properties. It builds the
' Grid from GetType(Grid_Columns) only after that, so the columns are already set when the grid
' receives the type. The buttons other than Close, the combo box, its label, the editable columns
' and the grid all share the "TDO Submissions" security group.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_USTravel.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Configuration handed to the constructor, fixed for the life of the instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.PanelTitle)>
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel

    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.PanelSubTitle)>
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel

    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.PanelUserInfo)>
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Unlike the other nullable fields, this starts at a fixed screen number rather than Nothing.
    ''' </summary>
    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.AppScreenID)>
    Public Property AppScreenID As Integer? = 4869

    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.SaveButton)>
    Public Property MainSaveButton As Buttons.Button

    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.CancelButton)>
    Public Property MainCancelButton As Buttons.Button

    ''' <summary>
    ''' Has no IFieldProperty attribute, unlike the Save and Cancel buttons, so it carries no
    ''' special-purpose tag.
    ''' </summary>
    Public Property Main_AddTaxTripButton As Buttons.Button

    ''' <summary>
    ''' Key field for the screen, tagged KeyField, and Nothing until a value is assigned.
    ''' </summary>
    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.KeyField)>
    Public Property ClientID As Integer? = Nothing

    ''' <summary>
    ''' These plain tagged values all start as Nothing, so a reader must treat Nothing as not yet
    ''' known rather than False or zero.
    ''' </summary>
    <IFieldProperty()>
    Public Property HasTaxTrip As Boolean? = Nothing

    <IFieldProperty()>
    Public Property IsNotValidNationality As Boolean? = Nothing

    <IFieldProperty()>
    Public Property TaxReturnID As Integer? = Nothing

    <IFieldProperty()>
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    <IFieldProperty()>
    Public Property USTravelYNAnswerIDComboBox_Label As Labels.Label

    <IFieldProperty()>
    Public Property USTravelYNAnswerIDComboBox As ComboBoxes.ComboBox


    <IFieldProperty(SpecialPurpose:=IFieldProperty.SPECIALPURPOSES.MainGrid)>
    Public Property Grid As Grids.Grid

    ''' <summary>
    ''' The Grid constructor receives this structure's type, not an instance, so the columns live in
    ''' Shared properties. Building a second Fields object overwrites them for every instance.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As Grids.GridColumn ' Only used when adding new lines to the grid
        Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn ' Only used when adding new lines to the grid
        ''' <summary>
        ''' Delete-state and error-display bookkeeping columns, created alongside the data columns
        ''' in the constructor.
        ''' </summary>
        Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property TaxTripID As GridColumn
        Public Shared Property TSJTypeName As GridColumn
        Public Shared Property ArrivalDate As GridColumn
        Public Shared Property DepartureDate As GridColumn
        Public Shared Property WorkingDays As GridColumn
        Public Shared Property USDays As GridColumn

        Public Shared Property EditTaxTripButton As GridColumn
    End Structure

#Region "Constructors"

    ''' <summary>
    ''' Order matters: the Grid_Columns properties must be assigned before the Grid line at the end,
    ''' which passes their type.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header Fields
        ' main title
        HeaderPanelTitleLabel = New Labels.Label With {
            .Font = Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Trips Back to the US"
        }

        ' sub title
        HeaderPanelSubTitleLabel = New Labels.Label With {
            .Font = Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }

        Dim cb As New Buttons.Button With
        {.Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False}
        MainCancelButton = cb

        ' IsDataAction is set on Save and Add Trip but not on Close.
        Dim sb As New Buttons.Button With
            {.IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False}
        MainSaveButton = sb

        ' Ties the Save button to the same security group as the other data controls.
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim btnAdd As New Buttons.Button With
    {.Caption = "&Add Trip",
    .Name = "AddTaxTrip",
    .Height = 23,
    .IsDataAction = True}
        Main_AddTaxTripButton = btnAdd
        Main_AddTaxTripButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim combo As New ComboBoxes.ComboBox With
        {.Name = "USTravelYNAnswerIDComboBox",
        .Height = 23}
        USTravelYNAnswerIDComboBox = combo
        USTravelYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The combo box alone also sets a design permission of Visible on top of its security
        ' group.
        USTravelYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible

        USTravelYNAnswerIDComboBox_Label = New Labels.Label With
        {.Caption = "Trips Back to the US?:"}
        USTravelYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        'Grid Fields

        'These fields are set to visible in the test harness for debugging purposes only
        'They can be set to not visible once you set the DB field to something that is not nVarChar (i.e. Boolean)
        Dim c As New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, , , False, False, False, False)
        Grid_Columns.COLUMN_ISVALID = c

        c = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, , , False, False, False, False)
        Grid_Columns.COLUMN_HASCHANGED = c

        c = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, , , False, False, False, False)
        Grid_Columns.COLUMN_ISDELETED = c

        c = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, , , False, False, False, False)
        Grid_Columns.COLUMN_ERRORFLAG = c

        ' The fourth argument is the column width, so the error button column is 21 wide and
        ' pinned to the left edge.
        c = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, , False, False, False, False)
        Grid_Columns.COLUMN_ERRORBUTTON = c

        c = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, , , False, False, False, False)
        Grid_Columns.COLUMN_ERRORTEXT = c


        ' Built from the field name alone, so these two identifier columns take every other
        ' setting from the constructor defaults.
        Grid_Columns.TaxReturnID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.TAXRETURNID)
        Grid_Columns.TaxTripID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.TAXTRIPID)
        ' Captioned "Trip By" and enabled for the security group, with no width given.
        Grid_Columns.TSJTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.TSJTYPENAME, Grids.ColumnType.Text, "Trip By", , , Security.PermissionType.Enabled, , , , , 25, Nothing, Nothing, "TDO Submissions")
        ' Both date columns use "dd MMM yyyy", showing a two-digit day, short month name and
        ' four-digit year, centred in a 90-wide column.
        Grid_Columns.ArrivalDate = New GridColumn(TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.ARRIVALDATE, Grids.ColumnType.Text, "US Arrival Date", 90, , Security.PermissionType.Enabled, , , , , , , , "TDO Submissions", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        Grid_Columns.DepartureDate = New GridColumn(TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.DEPARTUREDATE, Grids.ColumnType.Text, "Non-US Landing Date", 90, , Security.PermissionType.Enabled, , , , , , , , "TDO Submissions", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        ' "n0" shows whole numbers with group separators, so 1234 appears as "1,234" in an English
        ' culture, right-aligned.
        Grid_Columns.WorkingDays = New GridColumn(TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.WORKINGDAYS, Grids.ColumnType.Integer, "Working Days", 60, , Security.PermissionType.Enabled, , , , , , , , "TDO Submissions", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")
        Grid_Columns.USDays = New GridColumn(TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.USDAYS, Grids.ColumnType.Integer, "US Days", 60, , Security.PermissionType.Enabled, , , , , , , , "TDO Submissions", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")


        ' A ">>" button column 29 wide, pinned right, so it stays visible when the grid scrolls
        ' sideways.
        Grid_Columns.EditTaxTripButton = New GridColumn("GRID_EDITTAXTRIPBUTTON", Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Visible, True, , , , , , , "TDO Submissions")

        'The parameters for the Grids.Grid constructor are the table name, grid column list, primary key (column), permission,
        'enable delete, enable add, enable refresh, add save/cancel fields, add copy/paste buttons, add totals row, security group name
        Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TaxTrip_List.Fields.TAXTRIPID, Security.PermissionType.Visible, False, False, False, False, False, False, "TDO Submissions")

    End Sub

#End Region


End Class
End Namespace
