' Defines the controls for an editor screen that lists real property improvements: header labels,
' a close button, an add button, a required property filter combo box, and a grid with its
' columns. The constructor creates each control and grid column and stores the columns in shared
' properties of a nested structure. It then builds the grid from that structure's type, so every
' column is assigned before the grid is created. The add button, the grid, the edit button column
' and the editable data columns are tied to the "TDO Submissions" security group. Other screen
' state sits in nullable properties that start as Nothing.
Imports RalnoRo
Imports RalnoRo.ORM
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_CapitalGainPropertyImprovement.Editor

    ''' <summary>
    ''' Holds control instances only; it has no event handlers or data loading.
    ''' </summary>
    Public Class Fields : Implements IFields
        ''' <summary>
        ''' Set once from the constructor argument and never reassigned, because the field is
        ''' ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The order matters: the Grid_Columns properties must all be assigned before the Grid
        ''' constructor at the end receives GetType(Grid_Columns).
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            ' The title caption is fixed here, while the subtitle label below gets no caption at
            ' construction.
            HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Real Property Improvement"}
            HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
            ' The ampersand marks C as the access key under the usual WinForms caption convention;
            ' DefaultTabStop False leaves the button out of the default tab order.
            MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' IsDataAction is set only on this button, and the next line limits it to the security
            ' group.
            Main_AddTaxCapitalGainPropertyImprovementButton = New Controls.Buttons.Button With {.Caption = "&Add Real Property Improvement", .Name = "AddTaxCapitalGainPropertyImprovement", .Height = 23, .IsDataAction = True}
            Main_AddTaxCapitalGainPropertyImprovementButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Both the combo box and its label get the Required design permission, so the filter
            ' and its "*" caption are configured alike.
            Main_TaxCapitalGainPropertyIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "Main_TaxCapitalGainPropertyIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            Main_TaxCapitalGainPropertyIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Required
            Main_TaxCapitalGainPropertyIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .Caption = "Property: *"}
            Main_TaxCapitalGainPropertyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Required
            ' The six COLUMN_ bookkeeping columns are all Text, carry no header and use the Hidden
            ' permission, so they exist in the grid without being shown.
            Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other bookkeeping columns, the error button column has a width of 21 and
            ' is pinned left, though it is still Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both ID columns are numeric and Hidden; the improvement ID field name is the same
            ' key field the Grid constructor receives at the end.
            Grid_Columns.TaxCapitalGainPropertyID = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.TAXCAPITALGAINPROPERTYID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxCapitalGainPropertyImprovementID = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.TAXCAPITALGAINPROPERTYIMPROVEMENTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same "dd MMM yyyy" pattern fills both format slots, giving a two-digit day, an
            ' abbreviated month name and a four-digit year, centered in a column 90 wide.
            Grid_Columns.ImprovementDate = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.IMPROVEMENTDATE, Controls.Grids.ColumnType.Text, "Improvement" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' The eleventh argument is 50 here, 3 for CurrencyCode and 75 for the exchange rate
            ' text, while every other column leaves that slot Nothing.
            Grid_Columns.CompositeImprovementTypeName = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.COMPOSITEIMPROVEMENTTYPENAME, Controls.Grids.ColumnType.Text, "Improvement" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Editable, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Separator-type column 5 wide, with no field name from the list, placed between the
            ' type name and the currency code.
            Grid_Columns.PostSeparator122664 = New Controls.Grids.GridColumn("PostSeparator122664", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes an empty string as the header instead of Nothing, so the currency column is
            ' created with a blank caption.
            Grid_Columns.CurrencyCode = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.CURRENCYCODE, Controls.Grids.ColumnType.Text, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Editable, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' In .NET custom formatting, "#####,###,###,###,##0.###" groups thousands, keeps at
            ' least one integer digit and shows up to three decimals without trailing zeros. For
            ' example, 1234.5 shows as "1,234.5" and 1234.56789 as "1,234.568". With "g3", 1234.5
            ' becomes "1.23E+03".
            Grid_Columns.ImprovementAmt = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.IMPROVEMENTAMT, Controls.Grids.ColumnType.Numeric, "Improvement" & vbCrLf & "Amount", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' This is the only column with ColumnSummaryType.Sum, so only the USD amounts are
            ' totalled, using the same number format as the cells. For example, rows of 1000 and
            ' 250.5 give a summary of "1,250.5".
            Grid_Columns.USDImprovementAmt = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.USDIMPROVEMENTAMT, Controls.Grids.ColumnType.Numeric, "Improvement" & vbCrLf & "Amount (USD)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.CompositeImprovementExchangeRateDateText = New Controls.Grids.GridColumn(TaxCapitalGainPropertyImprovement_List.Fields.COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT, Controls.Grids.ColumnType.Text, "Exchange Rate (Daily)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, WinForms.Security.PermissionType.Editable, False, False, False, False, 75, Nothing, Nothing, "TDO Submissions", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The edit button column is pinned right with width 29 and a ">>" caption. It is the
            ' only column whose seventh argument is True, and its permission is Required rather
            ' than Hidden or Editable.
            Grid_Columns.EditTaxCapitalGainPropertyImprovementButton = New Controls.Grids.GridColumn("GRID_EDITTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON", Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, WinForms.Security.PermissionType.Required, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Built last, from the Grid_Columns type and keyed on the improvement ID field, with
            ' Required permission and the same security group as the editable columns.
            Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), TaxCapitalGainPropertyImprovement_List.Fields.TAXCAPITALGAINPROPERTYIMPROVEMENTID, WinForms.Security.PermissionType.Required, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

        ''' <summary>
        ''' Because every property is Shared, there is one set of columns per application domain,
        ''' and constructing another Fields instance overwrites the columns any earlier instance's
        ''' grid was given.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
            Public Shared Property TaxCapitalGainPropertyID As Controls.Grids.GridColumn
            Public Shared Property TaxCapitalGainPropertyImprovementID As Controls.Grids.GridColumn
            Public Shared Property ImprovementDate As Controls.Grids.GridColumn
            Public Shared Property CompositeImprovementTypeName As Controls.Grids.GridColumn
            Public Shared Property PostSeparator122664 As Controls.Grids.GridColumn
            Public Shared Property CurrencyCode As Controls.Grids.GridColumn
            Public Shared Property ImprovementAmt As Controls.Grids.GridColumn
            Public Shared Property USDImprovementAmt As Controls.Grids.GridColumn
            Public Shared Property CompositeImprovementExchangeRateDateText As Controls.Grids.GridColumn
            Public Shared Property EditTaxCapitalGainPropertyImprovementButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' These three properties satisfy IFields. The constructor assigns the title and subtitle
        ''' labels, but nothing in this class assigns HeaderPanelUserInfoLabel, so it stays Nothing
        ''' until set from outside.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' The only state property here that starts with a value instead of Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5498

        ''' <summary>
        ''' Created with the name "CancelButton" even though its caption reads Close.
        ''' </summary>
        Public Property MainCancelButton As Controls.Buttons.Button

        Public Property Main_AddTaxCapitalGainPropertyImprovementButton As Controls.Buttons.Button

        ''' <summary>
        ''' Marked both IsRequired and IsFilter, so the property selection acts as a required filter
        ''' for the grid's contents.
        ''' </summary>
        Public Property Main_TaxCapitalGainPropertyIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property Main_TaxCapitalGainPropertyIDFilterComboBox_Label As Controls.Labels.Label

        ''' <summary>
        ''' These nullable flags and the tax return ID start as Nothing, which stays distinct from
        ''' False or zero until a value is assigned; nothing in this class assigns them.
        ''' </summary>
        Public Property HasTaxCapitalGainPropertyImprovement As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        ''' <summary>
        ''' Assigned only at the end of the constructor, after all Grid_Columns entries exist.
        ''' </summary>
        Public Property Grid As Controls.Grids.Grid

    End Class

End Namespace
