' Builds the control set for an editor screen about US employment and equity-based compensation:
' header labels, Close/Save/Add buttons, three answer combo boxes with captions, and a read-only
' grid of compensation rows. The constructor creates every control in one pass and exposes each
' through a public property, for code that implements the screen through
' RalnoRo.WinForms.Interfaces.IFields to place and bind. Grid columns live in shared properties of
' the nested Grid_Columns structure, and the grid is built last from that type, so the column
' assignments must run before it. Because those properties are Shared, each new Fields instance
' replaces the column objects seen by every instance. Most data-facing controls carry the "TDO
' Submissions" security group, while the header labels and Close button do not.
Namespace TaxReturn_USEmploymentIncome.Editor

    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Members "

        ''' <summary>
        ''' Configuration handed to the constructor; ReadOnly, so it can only be set there and stays
        ''' fixed for the life of this instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructor "

        ''' <summary>
        ''' Creates controls in region order (labels and buttons, combo boxes, grid columns, then
        ''' the grid); only the last step depends on an earlier one. HeaderPanelUserInfoLabel is not
        ''' created here, so it is Nothing after construction.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

#Region " Labels "

            ' The title uses a 14-point font and a fixed caption; the subtitle below uses 12-point
            ' yellow text and gets no caption here, so it starts blank.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With
             {
                 .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                 .ForeColor = Color.White,
                 .Caption = "US Employment"
             }

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With
              {
                  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                  .ForeColor = Color.Yellow
              }

            ' The control Name "CancelButton" differs from the property name MainCancelButton, so
            ' code that looks the button up by Name must use "CancelButton".
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With
            {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Unlike Close, Save is flagged IsDataAction and has no Name set; both main buttons
            ' are 29 high and not default tab stops.
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With
            {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Only Save is tied to the security group; Close has no group and so keeps whatever
            ' default permission the button control has.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The Add button is shorter (23) than the main buttons and, like Save, is a data
            ' action under the same security group.
            Main_AddTaxEmploymentStockOption_USButton = New RalnoRo.WinForms.Controls.Buttons.Button With
            {
                .Caption = "&Add Equity-based Compensation",
                .Name = "AddTaxEmploymentStockOption_US",
                .Height = 23,
                .IsDataAction = True
            }

            Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

#Region " ComboBoxes "

            ' Each combo box follows one pattern: Name equal to its property name, height 23, the
            ' shared security group, Normal design permission, then a caption label in the same
            ' group so both follow the same permission.
            USEmploymentStockOptionFileYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With
            {
                .Name = "USEmploymentStockOptionFileYNAnswerIDComboBox",
                .Height = 23
            }
            USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
            USEmploymentStockOptionFileYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "US Equity-based Compensation Statements?:"
            }
            USEmploymentStockOptionFileYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Second combo box of the same pattern, for whether equity-based compensation was
            ' received.
            USEmploymentStockOptionYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With
            {
                .Name = "USEmploymentStockOptionYNAnswerIDComboBox",
                .Height = 23
            }
            USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
            USEmploymentStockOptionYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "US Equity-based Compensation Received?:"
            }
            USEmploymentStockOptionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Third combo box of the same pattern, for the employment question itself.
            USEmploymentYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With
            {
                .Name = "USEmploymentYNAnswerIDComboBox",
                .Height = 23
            }
            USEmploymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USEmploymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
            USEmploymentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "US Employment?:"
            }
            USEmploymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

#Region " Grids "

            ' Six bookkeeping columns (valid, changed, deleted, error flag, error button, error
            ' text) use literal names rather than silo field constants and are all Hidden TextBox
            ' columns with every optional argument left Nothing.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error-button column is the only bookkeeping column with a fourth argument (21)
            ' and a Left pin; the rest are unpinned.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The row key column; its field constant is also passed to the Grid constructor below,
            ' so renaming it in one place and not the other would break the match.
            Grid_Columns.TaxEmploymentStockOptionID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.TAXEMPLOYMENTSTOCKOPTIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden like the key, so it travels with each row without being shown.
            Grid_Columns.TaxReturnID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.TAXRETURNID, RalnoRo.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible columns switch to ReadOnly permission and name the security group in the
            ' fourteenth argument. This one fills the eleventh argument (100) and leaves the
            ' fourth Nothing, the reverse of the date and amount columns, which pass 90 in the
            ' fourth.
            Grid_Columns.CompositeEmployerName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.COMPOSITEEMPLOYERNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Employer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header into two lines ("Compensation" over "Type"); the eleventh
            ' argument here is 28.
            Grid_Columns.CompositeCompensationTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.COMPOSITECOMPENSATIONTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Compensation" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 28, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Dates are TextBox columns, centred, with "dd MMM yyyy" as both format arguments, so
            ' a day 5 of the third month shows as two-digit day, short month name, four-digit
            ' year.
            Grid_Columns.GrantDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.GRANTDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Grant" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Same layout and format pair as Grant Date.
            Grid_Columns.VestDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.VESTDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Vest" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Same layout and format pair as Grant Date.
            Grid_Columns.ExerciseDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.EXERCISEDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Exercise" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' The caption is an empty string rather than Nothing, giving a blank header; the
            ' eleventh argument is 3 and the text is right-aligned to sit beside the amounts.
            Grid_Columns.CurrencyCode = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.CURRENCYCODE, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The custom format groups digits and shows up to three decimals, so 1234.5 renders as
            ' "1,234.5" and 0 as "0"; the second format "g3" keeps three significant digits, so
            ' 12.345 gives "12.3".
            Grid_Columns.NoOfShares = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.NOOFSHARES, RalnoRo.WinForms.Controls.Grids.ColumnType.Decimal, "No of" & vbCrLf & "Shares", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' Both formats fix two decimals: "##0.00" renders 1234.5 as "1,234.50", and "n2" gives
            ' the same with culture group separators.
            Grid_Columns.GrantPrice = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.GRANTPRICE, RalnoRo.WinForms.Controls.Grids.ColumnType.Decimal, "Grant" & vbCrLf & "Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Same Decimal layout and format pair as Grant Price.
            Grid_Columns.ExercisePrice = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.EXERCISEPRICE, RalnoRo.WinForms.Controls.Grids.ColumnType.Decimal, "Exercise" & vbCrLf & "Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The only Button column and the only one pinned Right; it has Normal permission and
            ' is the only column with True in the seventh argument, so it stays usable while the
            ' data columns are ReadOnly.
            Grid_Columns.EditTaxEmploymentStockOption_USButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITTAXEMPLOYMENTSTOCKOPTION_USBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Normal, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Handed the Grid_Columns type rather than column instances, with the stock option ID
            ' field as key; it runs after every column assignment, so any shared property it reads
            ' from that type is already set.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USList.Fields.TAXEMPLOYMENTSTOCKOPTIONID, RalnoRo.WinForms.Security.PermissionType.Normal, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

#End Region

        End Sub
#End Region

#Region " Interface Labels "
        ''' <summary>
        ''' Header labels required by the interface; the title and subtitle are filled by the
        ''' constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region

#Region " Interface Properties "

        ''' <summary>
        ''' Property initialisers run before the constructor body, so this fixed screen id is in
        ''' place as soon as the object exists and can be overwritten through the setter.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4833
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Square brackets only escape identifiers; these names are not keywords, so the brackets
        ''' change nothing.
        ''' </summary>
        Public Property [Main_AddTaxEmploymentStockOption_USButton] As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Nullable, starting as Nothing; nothing in this file assigns it, so a reader must treat
        ''' Nothing as not yet known.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        ''' <summary>
        ''' Three-state flags: Nothing separates "not determined" from an explicit False.
        ''' </summary>
        Public Property [HasTaxEmploymentStockOption_US] As Boolean? = Nothing

        Public Property IsNotValidNationality As Boolean? = Nothing

        ''' <summary>
        ''' Instance property of this class, distinct from the shared Grid_Columns.TaxReturnID
        ''' column of the same name.
        ''' </summary>
        Public Property [TaxReturnID] As Integer? = Nothing
        ''' <summary>
        ''' Nothing until assigned; code testing it must handle Nothing as well as True and False.
        ''' </summary>
        Public Property [TaxReturnStatusID_IsFinal] As Boolean? = Nothing
        Public Property [VersionNo] As Integer? = Nothing

#End Region

#Region " ComboBoxes Properties "

        ''' <summary>
        ''' Each combo box sits beside its caption label; all six are assigned once in the
        ''' constructor.
        ''' </summary>
        Public Property USEmploymentStockOptionFileYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property USEmploymentStockOptionFileYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property USEmploymentStockOptionYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property USEmploymentStockOptionYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property USEmploymentYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property USEmploymentYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
#End Region

#Region " Grids "

        ''' <summary>
        ''' Created last in the constructor, after every Grid_Columns property is set.
        ''' </summary>
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Holds no instance data: every member is Shared, so one column set exists for the whole
        ''' application, and constructing another Fields replaces the column objects used by all
        ''' instances.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' Bookkeeping columns, all created Hidden.
            ''' </summary>
            Public Shared Property [COLUMN_ISVALID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [COLUMN_HASCHANGED] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [COLUMN_ISDELETED] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [COLUMN_ERRORFLAG] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [COLUMN_ERRORBUTTON] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [COLUMN_ERRORTEXT] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Data columns, in the same order as they are created in the constructor.
            ''' </summary>
            Public Shared Property [TaxEmploymentStockOptionID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [TaxReturnID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [CompositeEmployerName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [CompositeCompensationTypeName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [GrantDate] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [VestDate] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ExerciseDate] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [CurrencyCode] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [NoOfShares] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [GrantPrice] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ExercisePrice] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Row action column, pinned right in the grid.
            ''' </summary>
            Public Shared Property [EditTaxEmploymentStockOption_USButton] As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure
#End Region

    End Class
End Namespace
