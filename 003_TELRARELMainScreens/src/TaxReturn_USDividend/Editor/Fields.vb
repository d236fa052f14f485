' Builds the controls for an editor screen that lists US dividend income rows: header labels,
' Close, Save and Add buttons, two answer combo boxes with their labels, and a grid. The
' constructor first stores the configuration and creates the labels, buttons and combo boxes. It
' then fills the shared column properties of the nested Grid_Columns structure. Last, it creates
' the Grid, passing that structure's type and the dividend ID field name, so every column is in
' place before the grid is built. The nullable properties such as ClientID, TaxReturnID and
' VersionNo start as Nothing and are not set anywhere in this class.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Utilities.Constant
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Utilities
Imports RalnoRo.WinForms.Utilities.Constant
Imports RalnoRo.WinForms.Controls.DateBoxes
Imports RalnoRo.WinForms.Controls.Panels
Imports TELRAREL.Common.Utilities
Imports RalnoRo.WinForms.Controls.Textboxes
Imports RalnoRo.WinForms.Controls.OldBuilderMigration
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_USDividend.Editor
    ''' <summary>
    ''' Holds one screen's controls behind the IFields interface. Only the three header label
    ''' properties are tied to IFields members, and the constructor fills every control property
    ''' except HeaderPanelUserInfoLabel.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ' Purpose : Constructor
        ' 
        ' Inputs  : configuration - contains the application configuration
        Sub New(configuration As Configuration)
            '
            ' Persist the configuration
            '
            _cfg = configuration
            '
            ' If any later code depends on configuration values, then they should be initialized here (e.g. AppScreenID property)
            '
            '
            ' Initialize the form
            '
            HeaderPanelTitleLabel = New Label With {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = System.Drawing.Color.White,
                    .Caption = "US Dividend Income"
                }
            ' No caption is set on the subtitle label here, so it is created with only its font
            ' and colour.
            HeaderPanelSubTitleLabel = New Label With {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = System.Drawing.Color.Yellow
                }
            ' The Name "CancelButton" differs from the property name MainCancelButton, so lookups
            ' by name must use "CancelButton". The ampersand in the caption marks the access-key
            ' letter in the usual WinForms way.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Unlike the other two buttons, the Save button is given no Name. It is marked as a
            ' data action, as the Add button is but the Close button is not.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Both data-action buttons, both combo boxes, both combo labels and every visible data
            ' column use the same "TDO Submissions" security group, so that group name must be
            ' changed in all of them together.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The Add button is 23 high, like the combo boxes, while the two main buttons are 29.
            Main_AddTaxDividend_USButton = New Button With {
                .Caption = "&Add Dividend Income",
                .Name = "AddTaxDividend_US",
                .Height = 23,
                .IsDataAction = True
            }
            Main_AddTaxDividend_USButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The combo box's Name matches its property name exactly, unlike the Close button.
            USDividendForm1099AnswerTypeIDComboBox = New ComboBox With
                            {
                            .Name = "USDividendForm1099AnswerTypeIDComboBox",
                            .Height = 23
                            }
            USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Each combo box gets a design permission type as well as a security group, while each
            ' label gets only a security group.
            USDividendForm1099AnswerTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllUsersEnabled
            USDividendForm1099AnswerTypeIDComboBox_Label = New Label With {
                                                                          .Caption = "Form 1099-DIV for any dividend?:"
                                                                          }
            USDividendForm1099AnswerTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            USDividendYNAnswerIDComboBox = New ComboBox With
                            {
                            .Name = "USDividendYNAnswerIDComboBox",
                            .Height = 23
                            }
            USDividendYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USDividendYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllUsersEnabled
            USDividendYNAnswerIDComboBox_Label = New Label With {
                                                                          .Caption = "US Dividend Income?:"
                                                                          }
            USDividendYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The six COLUMN_ columns are alphanumeric and unpinned, with no caption and
            ' PermissionType.None. Only COLUMN_ERRORBUTTON below differs, with a width of 21 and
            ' left pinning.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Alphanumeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Alphanumeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Alphanumeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Alphanumeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORBUTTON is the only column pinned to the left. It therefore stays visible
            ' while the right-pinned status and edit columns stay on the other side.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Alphanumeric, Nothing, 21,
                            Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Alphanumeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            '
            ' KEY NON-DISPLAY COLUMNS
            ' (do not pass permission types to avoid certificate validation upon initialization)
            '
            Grid_Columns.TaxDividendID = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.TAXDIVIDENDID,
                            ColumnType.Numeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Like the dividend ID column, this key column takes its name from the
            ' TaxDividend_USList field constants rather than a literal string. A rename in that
            ' field list therefore carries through to the grid.
            Grid_Columns.TaxReturnID = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.TAXRETURNID,
                            ColumnType.Numeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.TrafficLightID = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.TRAFFICLIGHTID,
                            ColumnType.Numeric, Nothing, Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            '
            ' USER-INPUT COLUMNS
            '
            Grid_Columns.PayerName = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.PAYERNAME,
                            ColumnType.Alphanumeric, "Payer", Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AllUsersViewOnly,
                            False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Recipient column has the same settings as the Payer column apart from its field,
            ' its caption and the numeric argument in the eleventh position.
            Grid_Columns.TSJTypeName = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.TSJTYPENAME,
                            ColumnType.Alphanumeric, "Recipient", Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AllUsersViewOnly,
                            False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The vbCrLf splits the header into two lines, "Dividend" over "Amt". The "n2" format
            ' shows two decimals with group separators, so 1234.5 appears as 1,234.50 in an
            ' invariant-style culture. Right alignment lines the decimal points up.
            Grid_Columns.DividendAmt = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.DIVIDENDAMT,
                            ColumnType.Numeric, "Dividend" & vbCrLf & "Amt", 90,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AllUsersViewOnly,
                            False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' It has the same width, alignment and formats as the dividend amount, so the two
            ' money columns line up. The caption names USD for the withheld tax only.
            Grid_Columns.TaxAmt = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.TAXAMT,
                            ColumnType.Numeric, "Tax" & vbCrLf & "Withheld (USD)", 90,
                            Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.AllUsersViewOnly,
                            False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' The 5-wide separator column is pinned right and set just before the right-pinned
            ' Status and edit-button columns. It divides them from the scrolling data columns.
            Grid_Columns.PreSeparator122542 = New GridColumn("PreSeparator122542",
                            ColumnType.Separator, Nothing, 5,
                            Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AllUsersViewOnly,
                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Status is pinned right along with the separator and edit button, so it stays visible
            ' when the user scrolls horizontally.
            Grid_Columns.QuestionStatusName = New GridColumn(DAL.Silos.TaxDividend_USList.Fields.QUESTIONSTATUSNAME,
                            ColumnType.Alphanumeric, "Status", Nothing,
                            Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AllUsersViewOnly,
                            False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The edit button column shows ">>". It is the only column that passes True as its
            ' first boolean argument and, apart from the grid itself, the only grid element given
            ' AllUsersEnabled.
            Grid_Columns.EditTaxDividend_USButton = New GridColumn("GRID_EDITTAXDIVIDEND_USBUTTON",
                                    ColumnType.Button, ">>", 29,
                                    Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AllUsersEnabled,
                                    True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing,
                                    ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            '
            ' GRID (GRID_MAIN)
            '


            Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.TaxDividend_USList.Fields.TAXDIVIDENDID, PermissionType.AllUsersEnabled,
                            False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

        End Sub

        ''' <summary>
        ''' The header labels are the only members tied to IFields. HeaderPanelUserInfoLabel is
        ''' never assigned in the constructor, so it stays Nothing until other code sets it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Property initializers run before the constructor body, so this default is already in
        ''' place while the constructor runs. Values read during construction should be set this way
        ''' or directly in the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4854
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property Main_AddTaxDividend_USButton As Button
        ''' <summary>
        ''' A value of Nothing here means "not yet known" rather than zero. Code that reads these
        ''' properties must check HasValue before it uses the value.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' It is a tri-state flag: Nothing until set, then True or False.
        ''' </summary>
        Public Property HasTaxDividend_US As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' It is nullable like the other context flags, so a False value and an unset value are
        ''' different states.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        ''' <summary>
        ''' Nothing by default. It is not set by anything in this class.
        ''' </summary>
        Public Property VersionNo As Integer? = Nothing
        Public Property USDividendForm1099AnswerTypeIDComboBox_Label As Label
        Public Property USDividendForm1099AnswerTypeIDComboBox As ComboBox
        Public Property USDividendYNAnswerIDComboBox_Label As Label
        Public Property USDividendYNAnswerIDComboBox As ComboBox
        Public Property Grid As Grid
        ''' <summary>
        ''' It is assigned once in the constructor and is read-only afterwards. Nothing else in this
        ''' class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' It is a structure with only Shared properties, so it holds no instance data. The Grid
        ''' receives it by type. Because the properties are Shared, creating a second Fields
        ''' replaces the column objects for every earlier instance too.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            ''' <summary>
            ''' These six columns are created by literal name rather than from the
            ''' TaxDividend_USList field constants.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The dividend ID field is also the key column name passed to the Grid constructor, so
            ''' this column must keep the same field constant.
            ''' </summary>
            Public Shared Property TaxDividendID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property PayerName As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property DividendAmt As GridColumn
            Public Shared Property TaxAmt As GridColumn
            ''' <summary>
            ''' The number in this column's name is taken into its column name string, so both must
            ''' change together if it is renamed.
            ''' </summary>
            Public Shared Property PreSeparator122542 As GridColumn

            ''' <summary>
            ''' It is set after the separator column and pinned right like it.
            ''' </summary>
            Public Shared Property QuestionStatusName As GridColumn

            ''' <summary>
            ''' This column's name string "GRID_EDITTAXDIVIDEND_USBUTTON" differs from the property
            ''' name, so code that matches clicks by column name has to use that string.
            ''' </summary>
            Public Shared Property EditTaxDividend_USButton As GridColumn
        End Structure
    End Class
End Namespace
