' Builds the controls and grid layout for the rental property improvement editor screen: two
' header labels, a close button, an add button restricted to a security group, a required
' rental-property filter combo box with its label, and a grid of improvement rows. The constructor
' creates everything in one pass and assigns each column to a shared property of the nested
' Grid_Columns structure. It builds the grid last and passes it that structure's type, after every
' column is already set. Because the columns are shared, each new Fields instance replaces the
' column objects created by any earlier instance.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.Reporting
Imports Telerik.WinControls.UI
Imports System.Configuration
Imports TELRAREL.Common

Namespace TaxReturn_PropertyImprovement.Editor
Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        ' The title gets a fixed caption in white. The subtitle below gets a smaller font and
        ' yellow text but no caption, so its text stays empty here.
        HeaderPanelTitleLabel = New Label With
            {
                  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                  .ForeColor = Drawing.Color.White,
                  .Caption = "Rental Property Improvement"
            }
        HeaderPanelSubTitleLabel = New Label With
            {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow
            }

        ' Named "CancelButton" and kept out of the default tab order, so tabbing through the
        ' screen does not land on it.
        MainCancelButton = New Button With
                {
                    .Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False
                }

        ' Marked as a data action. Its access is restricted on the next line to the same "TDO
        ' Submissions" group that the grid and its visible columns use.
        Main_AddTaxPropertyImprovementButton = New Button With
                {
                    .Caption = "&Add Rental Property Improvement",
                    .Name = "AddTaxPropertyImprovement",
                    .Height = 23,
                    .IsDataAction = True
                }
        Main_AddTaxPropertyImprovementButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The filter is both required and a filter. The label's trailing asterisk matches the
        ' IsRequired flag, so changing one should mean changing the other.
        Main_TaxPropertyIDFilterComboBox = New ComboBox With {.Name = "Main_TaxPropertyIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ' The combo box and its label both get Edit as their design permission type, so they are
        ' set up alike for permission handling.
        Main_TaxPropertyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Main_TaxPropertyIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .Caption = "Rental Property: *"}
        Main_TaxPropertyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ' Six unbound bookkeeping columns, all hidden. They differ only in name, except that the
        ' error-button column has a width of 21 and is pinned to the right.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.unbound, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.unbound, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.unbound, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.unbound, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.unbound, Nothing, 21, PinnedColumnPosition.Right, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.unbound, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Four numeric columns bound to the list's ID fields and left hidden.
        ' TaxPropertyImprovementID matches the key field passed to the grid at the end of the
        ' constructor.
        Grid_Columns.TaxPropertyID = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.TAXPROPERTYID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxPropertyImprovementID = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.TAXPROPERTYIMPROVEMENTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxReturnID = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.TAXRETURNID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.TRAFFICLIGHTID, ColumnType.numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible columns are read-only and tie to "TDO Submissions" through the fourteenth
        ' argument. Arguments are positional: the third is the caption, the fourth the width
        ' (Nothing leaves it unset). The eleventh is given only on the text columns (129, 56, 3,
        ' 75, 20).
        Grid_Columns.PropertyShortAddress = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.PROPERTYSHORTADDRESS, ColumnType.unbound, "Property", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CompositeImprovementTypeName = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.COMPOSITEIMPROVEMENTTYPENAME, ColumnType.unbound, "Improvement Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 56, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A 5-wide separator column splits the property and type columns from the currency and
        ' amount group.
        Grid_Columns.PostSeparator122568 = New GridColumn("PostSeparator122568", ColumnType.separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' An empty caption, rather than Nothing, gives the currency column a blank header above
        ' the code beside the amount.
        Grid_Columns.CurrencyCode = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.CURRENCYCODE, ColumnType.unbound, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines. The amount is right-aligned with a width of 90.
        ' The custom .NET format groups thousands, keeps at least one integer digit and shows up
        ' to three decimals, so 1234567.5 displays as 1,234,567.5 and 0 as 0.
        Grid_Columns.ImprovementAmt = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.IMPROVEMENTAMT, ColumnType.numeric, "Improvement" & vbCrLf & "Amount", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        ' Same layout and format as the local amount column, but bound to the USD value.
        Grid_Columns.USDImprovementAmt = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.USDIMPROVEMENTAMT, ColumnType.numeric, "Improvement" & vbCrLf & "Amount (USD)", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
        Grid_Columns.CompositeImprovementExchangeRateDateText = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT, ColumnType.unbound, "Exchange Rate (Daily)", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This separator, the status column and the edit button column are all pinned left, so
        ' they stay in view while the amount columns scroll.
        Grid_Columns.PreSeparator122662 = New GridColumn("PreSeparator122662", ColumnType.separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.QuestionStatusName = New GridColumn(DAL.Silos.TaxPropertyImprovement_List.Fields.QUESTIONSTATUSNAME, ColumnType.unbound, "Status", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column with Edit permission and the only one with True as its seventh argument.
        ' Its ">>" caption sits in a 29-wide button cell. Its name is a fixed string, not a list
        ' field.
        Grid_Columns.EditTaxPropertyImprovementButton = New GridColumn("GRID_EDITTAXPROPERTYIMPROVEMENTBUTTON", ColumnType.button, ">>", 29, PinnedColumnPosition.Left, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Created after every Grid_Columns property is assigned. It gets the structure's type,
        ' TAXPROPERTYIMPROVEMENTID as its key field, Edit permission and the "TDO Submissions"
        ' group.
        Grid = New Grid("Grid", GetType(Fields.Grid_Columns), DAL.Silos.TaxPropertyImprovement_List.Fields.TAXPROPERTYIMPROVEMENTID, PermissionType.Edit, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
    End Sub

    ''' <summary>
    ''' The title and subtitle labels are created in the constructor. The user-info label is not, so
    ''' it stays Nothing unless something assigns it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Unlike the other nullable properties, this one starts with a fixed value instead of Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5497

    Public Property MainCancelButton As Button
    Public Property Main_AddTaxPropertyImprovementButton As Button
    Public Property Main_TaxPropertyIDFilterComboBox As ComboBox
    Public Property Main_TaxPropertyIDFilterComboBox_Label As Label

    ''' <summary>
    ''' These nullable flags and the return ID start as Nothing, which stays distinct from False or
    ''' 0. No code in this class assigns them.
    ''' </summary>
    Public Property HasTaxPropertyImprovement As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    Public Property Grid As Grid
    ''' <summary>
    ''' Holds only shared properties, so an instance carries no data. The columns live at type level
    ''' and are shared by every Fields instance, which is why each constructor call overwrites them.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property TaxPropertyID As GridColumn
        Public Shared Property TaxPropertyImprovementID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property PropertyShortAddress As GridColumn
        Public Shared Property CompositeImprovementTypeName As GridColumn
        Public Shared Property PostSeparator122568 As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property ImprovementAmt As GridColumn
        Public Shared Property USDImprovementAmt As GridColumn
        Public Shared Property CompositeImprovementExchangeRateDateText As GridColumn
        Public Shared Property PreSeparator122662 As GridColumn
        Public Shared Property QuestionStatusName As GridColumn
        Public Shared Property EditTaxPropertyImprovementButton As GridColumn
    End Structure

End Class
End Namespace
