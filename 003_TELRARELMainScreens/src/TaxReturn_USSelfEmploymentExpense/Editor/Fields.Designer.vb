Namespace TaxReturn_USSelfEmploymentExpense.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' CTOR
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration


            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Drawing.Color.White, .Caption = "US Self-Employment Expenses"}

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow}


            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            Main_AddTaxSelfEmploymentExpense_USButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                  .Caption = "&Add Self-Employment Expense",
                  .Name = "AddTaxSelfEmploymentExpense_US",
                  .Height = 23,
                  .IsDataAction = True}
            Main_AddTaxSelfEmploymentExpense_USButton.ControlPermissions.SecurityGroup = "TDO Submissions"


            Main_TaxSelfEmploymentIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
                  .Name = "Main_TaxSelfEmploymentIDFilterComboBox",
                  .IsFilter = True,
                  .Height = 23}

            Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READ

            Main_TaxSelfEmploymentIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {
                  .IsFilterLabel = True,
                  .Caption = "Self Employment Business:"}

            Main_TaxSelfEmploymentIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READ


            'COLUMNS
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing,
                                                                                              Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                              False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                              RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                              ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing,
                                                                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                                 False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                 RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                 ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing,
                                                                                                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing,
                                                                                                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, 21,
                                                                                                  Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                                  False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                  RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing,
                                                                                                Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                                False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.TaxReturnID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.TAXRETURNID,
                                                                                           RalnoRo.WinForms.Controls.Grids.ColumnType.Int32, Nothing, Nothing,
                                                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.TaxSelfEmploymentExpenseID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.TAXSELFEMPLOYMENTEXPENSEID,
                                                                                                          RalnoRo.WinForms.Controls.Grids.ColumnType.Int32, Nothing, Nothing,
                                                                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                                          False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                          ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.TaxSelfEmploymentID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.TAXSELFEMPLOYMENTID,
                                                                                                   RalnoRo.WinForms.Controls.Grids.ColumnType.Int32, Nothing, Nothing,
                                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.DELETE,
                                                                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                   RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.BusinessName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.BUSINESSNAME,
                                                                                            RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Self Employment" & vbCrLf & "Business", Nothing,
                                                                                            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.WRITE,
                                                                                            False, False, False, False, 100, Nothing, Nothing, "TDO Submissions",
                                                                                            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                            ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.CompositeExpenseText = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.COMPOSITEEXPENSETEXT,
                                                                                                    RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Expense Type", Nothing,
                                                                                                    Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.WRITE,
                                                                                                    False, False, False, False, 58, Nothing, Nothing, "TDO Submissions",
                                                                                                    RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                    ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.PreSeparator117312 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator117312", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5,
                                                                                                  Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.WRITE,
                                                                                                  False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                                  RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                  ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.CurrencyCode = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.CURRENCYCODE,
                                                                                            RalnoRo.WinForms.Controls.Grids.ColumnType.String, "", Nothing,
                                                                                            Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.WRITE,
                                                                                            False, False, False, False, 3, Nothing, Nothing, "TDO Submissions",
                                                                                            RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                            ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.ExpenseAmt = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.EXPENSEAMT,
                                                                                          RalnoRo.WinForms.Controls.Grids.ColumnType.Int32, "Expense" & vbCrLf & "Amt", 90,
                                                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.WRITE,
                                                                                          False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
                                                                                          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                          ContentAlignment.MiddleRight, Nothing, Nothing, Nothing,
                                                                                          "#####,###,###,###,##0.00", "n2", Nothing)

            Grid_Columns.PriorYearExpenseAmtUSD = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.PRIORYEAREXPENSEAMTUSD,
                                                                                                      RalnoRo.WinForms.Controls.Grids.ColumnType.Int32, "Prior Year" & vbCrLf & "USD Expense Amt", 90,
                                                                                                      Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.WRITE,
                                                                                                      False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
                                                                                                      RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                      ContentAlignment.MiddleRight, Nothing, Nothing, Nothing,
                                                                                                      "#####,###,###,###,##0.00", "n2", Nothing)

            Grid_Columns.EditTaxSelfEmploymentExpense_USButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITTAXSELFEMPLOYMENTEXPENSE_USBUTTON",
                                                                                                                     RalnoRo.WinForms.Controls.Grids.ColumnType.EditButton, ">>", 29,
                                                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.READ,
                                                                                                                     True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
                                                                                                                     RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                                                     ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            'GRIDS
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid",
                                                               GetType(Grid_Columns),
                                                               TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList.Fields.TAXSELFEMPLOYMENTEXPENSEID,
                                                               RalnoRo.WinForms.Security.PermissionType.READ,
                                                               False, False, False, False, False, False,
                                                               "TDO Submissions",
                                                               False, Nothing, Nothing, Nothing, False, True)

        End Sub

        Friend Structure Grid_Columns

            Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

            Shared Property TaxReturnID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Shared Property TaxSelfEmploymentExpenseID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Shared Property TaxSelfEmploymentID As RalnoRo.WinForms.Controls.Grids.GridColumn

            Shared Property BusinessName As RalnoRo.WinForms.Controls.Grids.GridColumn

            Shared Property CompositeExpenseText As RalnoRo.WinForms.Controls.Grids.GridColumn

            Shared Property PreSeparator117312 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Shared Property CurrencyCode As RalnoRo.WinForms.Controls.Grids.GridColumn

            Shared Property ExpenseAmt As RalnoRo.WinForms.Controls.Grids.GridColumn


            Shared Property PriorYearExpenseAmtUSD As RalnoRo.WinForms.Controls.Grids.GridColumn


            Shared Property EditTaxSelfEmploymentExpense_USButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        Public Property AppScreenID As Int32? = 4951
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_AddTaxSelfEmploymentExpense_USButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_TaxSelfEmploymentIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property Main_TaxSelfEmploymentIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HasProformaData As Boolean? = Nothing
        Public Property HasTaxSelfEmploymentExpense_US As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Int32? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
    End Class
End Namespace
