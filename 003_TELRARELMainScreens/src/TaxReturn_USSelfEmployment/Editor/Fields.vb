' Builds the controls for a screen that lists a tax return's US self-employment businesses: header
' labels, Save, Close and Add buttons, a yes/no combo box with its label, and a grid. The
' constructor creates each control, then fills every shared column property of Grid_Columns, and
' only after that constructs the Grid, handing it the Grid_Columns type and the self-employment ID
' field as its key. Because the column definitions are Shared, each new Fields instance overwrites
' the columns seen by every other instance. The nullable state properties are never assigned here
' and stay Nothing until other code sets them.
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_USSelfEmployment.Editor
''' <summary>
''' Only the three header label properties are tied to IFields; the remaining controls and state are
''' reachable only through this concrete class. HeaderPanelUserInfoLabel is not created by the
''' constructor, so it is Nothing after construction.
''' </summary>
Public Class Fields
Implements IFields

#Region " Base Fields "

    ''' <summary>
    ''' Set once from the constructor argument and, being ReadOnly, cannot be replaced afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Standard Controls "

    Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Every new instance starts at 4950; because the property is nullable, callers can also set it
    ''' to Nothing.
    ''' </summary>
    Public Property AppScreenID() As Integer? = 4950

#End Region

#Region " Headline Controls "

    Public Property MainSaveButton() As Button

    Public Property MainCancelButton() As Button

    Public Property Main_AddTaxSelfEmployment_USButton() As Button
    ''' <summary>
    ''' Nullable, so Nothing remains distinct from False and readers can tell an unset answer from
    ''' an explicit no.
    ''' </summary>
    Public Property HasTaxSelfEmployment_US As Boolean? = Nothing

    ''' <summary>
    ''' Same tri-state pattern: Nothing until some other code decides the value.
    ''' </summary>
    Public Property IsNotValidNationality As Boolean? = Nothing

    ''' <summary>
    ''' Nothing until assigned; nothing in this class sets it.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
    ''' <summary>
    ''' Nullable flag that starts as Nothing, so a check for True alone treats the unset case the
    ''' same as False.
    ''' </summary>
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

#End Region

#Region " Primary Controls "

    ''' <summary>
    ''' Caption label paired with the combo box below; both use the same security group.
    ''' </summary>
    Public Property USSelfEmploymentYNAnswerIDComboBox_Label() As Label
    ''' <summary>
    ''' Created in the constructor without any items; this class adds no choices to it.
    ''' </summary>
    Public Property USSelfEmploymentYNAnswerIDComboBox() As ComboBox

    ''' <summary>
    ''' Constructed last in the constructor, after every Grid_Columns property has been assigned.
    ''' </summary>
    Public Property Grid() As Grid

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Steps run in a fixed order: header labels, headline buttons, the filter combo box and label,
    ''' then all grid columns, and finally the Grid. Moving the Grid creation above the column
    ''' assignments would hand it a type whose shared properties are still Nothing or still hold an
    ''' earlier instance's definitions.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration


        ' _HeaderPanel 
        Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        ' The caption is assigned after the With block, so the label exists with its font and
        ' colour before the text is applied.
        Me.HeaderPanelTitleLabel.Caption = "US Self-Employment Income"
        ' No caption is given to the subtitle, so it shows whatever text other code assigns later.
        Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}


        ' _HeadlinePanel 
        Me.MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .DefaultTabStop = False, .Caption = "&Close"}

        ' Save and Close share a height of 29 and have DefaultTabStop off. Only Save is flagged
        ' IsDataAction and restricted to a security group.
        Me.MainSaveButton = New Button With {.IsDataAction = True, .Height = 29, .DefaultTabStop = False, .Caption = "&Save"}
        ' The literal "TDO Submissions" is repeated on every secured control and column, so
        ' changing the group means editing each occurrence.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Shorter than Save and Close (23 against 29) and flagged IsDataAction like Save. It gets
        ' the same security group on the next line.
        Me.Main_AddTaxSelfEmployment_USButton = New Button() With {.Caption = "&Add Self-Employment Business", .Height = 23, .Name = "AddTaxSelfEmployment_US", .IsDataAction = True}
        Me.Main_AddTaxSelfEmployment_USButton.ControlPermissions.SecurityGroup = "TDO Submissions"




        ' _FilterPanel

        Me.USSelfEmploymentYNAnswerIDComboBox = New ComboBox With {.Name = "USSelfEmploymentYNAnswerIDComboBox", .Height = 23}
        ' The combo box's permission settings are split over two statements: first the group, then
        ' the design permission type.
        Me.USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The combo box, the edit button column and the Grid itself all use ViewFromCode. The
        ' label does not get a design permission type here.
        Me.USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ViewFromCode
        Me.USSelfEmploymentYNAnswerIDComboBox_Label = New Label With {.Caption = "US Self-Employment Income?:"}
        ' The label is secured with the same group as its combo box.
        Me.USSelfEmploymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' _ContentPanel.Grid

        ' Hidden Non Display Columns
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' All status columns are Text typed and marked Hidden, so they exist in the grid's data
        ' without being displayed.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Error Columns
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only error column given a width (21) and pinned to the left; like the other
        ' error columns it is still marked Hidden.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Hidden Primary Key Fields
        Grid_Columns.TaxReturnID = New GridColumn(TaxSelfEmployment_USList.Fields.TAXRETURNID, ColumnType.DollarAmount, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The field name used here is the same one passed to the Grid constructor as its key.
        Grid_Columns.TaxSelfEmploymentID = New GridColumn(TaxSelfEmployment_USList.Fields.TAXSELFEMPLOYMENTID, ColumnType.DollarAmount, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden like the two ID columns above, and declared with the same column type.
        Grid_Columns.TrafficLightID = New GridColumn(TaxSelfEmployment_USList.Fields.TRAFFICLIGHTID, ColumnType.DollarAmount, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Display Columns
        Grid_Columns.CompositeBusinessName = New GridColumn(TaxSelfEmployment_USList.Fields.COMPOSITEBUSINESSNAME, ColumnType.Text, "Business Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header text over two lines. The same is done for the proprietor,
        ' address, date, square-foot and home headers.
        Grid_Columns.CompositeBusinessActivityName = New GridColumn(TaxSelfEmployment_USList.Fields.COMPOSITEBUSINESSACTIVITYNAME, ColumnType.Text, "Business" & vbCrLf & "Activity", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TSJTypeName = New GridColumn(TaxSelfEmployment_USList.Fields.TSJTYPENAME, ColumnType.Text, "Business" & vbCrLf & "Proprietor", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.USStateCode = New GridColumn(TaxSelfEmployment_USList.Fields.USSTATECODE, ColumnType.Text, "US State", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, 2, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortAddress = New GridColumn(TaxSelfEmployment_USList.Fields.SHORTADDRESS, ColumnType.Text, "Business" & vbCrLf & "Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The column is Text typed but given the "dd MMM yyyy" format twice: a two-digit day, a
        ' three-letter month abbreviation and a four-digit year. It is centred, while the other
        ' text columns are left-aligned.
        Grid_Columns.StartDate = New GridColumn(TaxSelfEmployment_USList.Fields.STARTDATE, ColumnType.Text, "Date Started" & vbCrLf & "Or Incorporated", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' A Separator-typed column 5 wide, used only to break the display columns into visual
        ' groups. It has no data field name from TaxSelfEmployment_USList.
        Grid_Columns.PreSeparator117304 = New GridColumn("PreSeparator117304", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Right-aligned and given no visible header text, unlike the other text columns.
        Grid_Columns.CurrencyCode = New GridColumn(TaxSelfEmployment_USList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column with ColumnSummaryType.Sum, so it is the only one totalled.
        ' "#####,###,###,###,##0.00" groups thousands with commas and always shows two decimals
        ' with at least one integer digit. For example, 1234567.5 is shown as 1,234,567.50 and 0.5
        ' as 0.50.
        Grid_Columns.Income = New GridColumn(TaxSelfEmployment_USList.Fields.INCOME, ColumnType.DollarAmount, "Income", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        ' Uses the same two formats as Income but ColumnSummaryType.None, so tax due gets no
        ' total.
        Grid_Columns.LocalTax = New GridColumn(TaxSelfEmployment_USList.Fields.LOCALTAX, ColumnType.DollarAmount, "Tax Due", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        Grid_Columns.PreSeparator117293 = New GridColumn("PreSeparator117293", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The "n0" format rounds to a whole number with group separators. Under an English
        ' culture, 1500.6 is shown as 1,501.
        Grid_Columns.BusinessSqFt = New GridColumn(TaxSelfEmployment_USList.Fields.BUSINESSSQFT, ColumnType.DollarAmount, "Business" & vbCrLf & "Sq Ft", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Formatted, sized and aligned the same as Business Sq Ft.
        Grid_Columns.HomeSqFt = New GridColumn(TaxSelfEmployment_USList.Fields.HOMESQFT, ColumnType.DollarAmount, "Home" & vbCrLf & "Sq Ft", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator117305 = New GridColumn("PreSeparator117305", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Expense_YNAnswerName = New GridColumn(TaxSelfEmployment_USList.Fields.EXPENSE_YNANSWERNAME, ColumnType.Text, "Expenses?", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewAndEdit, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator, the Status column and the edit button column are all pinned right, so in
        ' the Telerik grid they stay in view while the unpinned columns scroll horizontally.
        Grid_Columns.PreSeparator123229 = New GridColumn("PreSeparator123229", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ViewAndEdit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last display column, pinned right. After it comes the edit button column: ">>" in a
        ' 29-wide, right-pinned ColumnType.Edit column with ViewFromCode permission and its own
        ' "GRID_…" name instead of a list field name.
        Grid_Columns.QuestionStatusName = New GridColumn(TaxSelfEmployment_USList.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ViewAndEdit, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Button Grid Columns
        Grid_Columns.EditTaxSelfEmployment_USButton = New GridColumn("GRID_EDITTAXSELFEMPLOYMENT_USBUTTON", ColumnType.Edit, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ViewFromCode, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Grid
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), TaxSelfEmployment_USList.Fields.TAXSELFEMPLOYMENTID, PermissionType.ViewFromCode, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
    End Sub

#End Region

#Region " Grid Columns "

    ''' <summary>
    ''' A structure used only as a holder of Shared properties, whose type is passed to the Grid. No
    ''' instance state is kept: each Fields constructor overwrites these properties for the whole
    ''' application, and the most recent construction wins.
    ''' </summary>
    Friend Structure Grid_Columns

#Region " Hidden Fields "

        ''' <summary>
        ''' Hidden row-state columns, filled by the constructor's "Hidden Non Display Columns"
        ''' block.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID() As GridColumn
        Public Shared Property COLUMN_HASCHANGED() As GridColumn
        Public Shared Property COLUMN_ISDELETED() As GridColumn

#End Region

#Region " Error Columns "

        ''' <summary>
        ''' Set by the constructor's error block. All three are hidden, and only the error button
        ''' column has a fixed width and left pinning.
        ''' </summary>
        Public Shared Property COLUMN_ERRORFLAG() As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON() As GridColumn
        Public Shared Property COLUMN_ERRORTEXT() As GridColumn

#End Region

#Region " Primary Keys "

        ''' <summary>
        ''' These three hold the columns for the return, business and traffic-light IDs. All are
        ''' hidden, and TaxSelfEmploymentID's field is the Grid's key.
        ''' </summary>
        Public Shared Property TaxReturnID() As GridColumn
        Public Shared Property TaxSelfEmploymentID() As GridColumn
        Public Shared Property TrafficLightID() As GridColumn

#End Region

        ''' <summary>
        ''' Visible columns. Property names here match the constructor assignments one for one,
        ''' including the separator placeholders.
        ''' </summary>
        Public Shared Property CompositeBusinessName() As GridColumn
        Public Shared Property CompositeBusinessActivityName() As GridColumn
        Public Shared Property TSJTypeName() As GridColumn
        Public Shared Property USStateCode() As GridColumn
        Public Shared Property ShortAddress() As GridColumn
        Public Shared Property StartDate() As GridColumn
        ''' <summary>
        ''' A separator placeholder. It has no data field and exists only so the constructor's
        ''' separator column has somewhere to be stored.
        ''' </summary>
        Public Shared Property PreSeparator117304() As GridColumn
        Public Shared Property CurrencyCode() As GridColumn
        ''' <summary>
        ''' Holds the only summed column, so any total row shows a figure just for income.
        ''' </summary>
        Public Shared Property Income() As GridColumn
        Public Shared Property LocalTax() As GridColumn
        Public Shared Property PreSeparator117293() As GridColumn
        Public Shared Property BusinessSqFt() As GridColumn
        Public Shared Property HomeSqFt() As GridColumn
        Public Shared Property PreSeparator117305() As GridColumn
        Public Shared Property Expense_YNAnswerName() As GridColumn
        ''' <summary>
        ''' The separator that begins the right-pinned group.
        ''' </summary>
        Public Shared Property PreSeparator123229() As GridColumn
        Public Shared Property QuestionStatusName() As GridColumn
        ''' <summary>
        ''' The property name differs from the column's own name string,
        ''' "GRID_EDITTAXSELFEMPLOYMENT_USBUTTON". Code that looks the column up by name must use
        ''' that string, not the property name.
        ''' </summary>
        Public Shared Property EditTaxSelfEmployment_USButton() As GridColumn

    End Structure

#End Region

End Class
End Namespace
