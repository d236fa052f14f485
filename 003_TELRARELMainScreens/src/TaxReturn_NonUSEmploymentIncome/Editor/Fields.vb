' Builds, in its constructor, every control definition for the Non-US Employment Income screen:
' header labels, a close button, an add button, a required employer filter and a grid over
' TaxEmployment_List fields. Grid columns go into the shared properties of the nested Grid_Columns
' structure, and only after all of them are assigned is the grid created from that structure's
' type. Permission levels and the "TDO Submissions" security group are attached to controls and
' columns as each is created. The other properties hold screen state such as TaxReturnID and
' nullable flags, which start as Nothing and are not filled in by this constructor.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_NonUSEmploymentIncome.Editor
    ''' <summary>
    ''' Implements IFields through the three header label properties in the region below; every
    ''' other control and state property is specific to this screen.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Taken from the constructor argument and read-only, so it stays the same for the life of
        ''' the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates controls in a fixed order: header labels, then the main buttons and filter, then
        ''' the Grid_Columns entries, and the Grid last, because it is built from the column
        ''' structure's type.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title gets a larger first font argument (14) than the subtitle (12) and white
            ' text against the subtitle's yellow; only the title's caption is fixed here.
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Non-US Employment Income"}
            ' No caption is set on the subtitle in this constructor, unlike the title above.
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

            'Main
            Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Marked IsDataAction with height 23, while the Close button above is 29 high and has
            ' DefaultTabStop turned off instead.
            Me.Main_AddTaxEmploymentButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Employment Income", .Name = "AddTaxEmployment", .Height = 23, .IsDataAction = True}
            ' Puts the add button in the same "TDO Submissions" group that the grid and its
            ' captioned columns name, so one group setting governs both.
            Me.Main_AddTaxEmploymentButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' IsRequired and IsFilter together make this a mandatory filter; the asterisk in the
            ' label's caption below shows the same requirement to the user.
            Me.Main_TaxEmployerIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "Main_TaxEmployerIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            ' Design permission is Read, the same level given to its label just below.
            Me.Main_TaxEmployerIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
            Me.Main_TaxEmployerIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .Caption = "Employer: *"}
            Me.Main_TaxEmployerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

            ' The six COLUMN_ columns are named by string literals, not TaxEmployment_List field
            ' constants; they have no caption or width, use Full permission and name no security
            ' group.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only one of the six with a width (21) and a pin, to the left, so it stays in
            ' view while the grid scrolls sideways.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from TaxEmployment_List.Fields, so a change to a field
            ' constant carries through here; the four ID columns are Numeric, uncaptioned and at
            ' Full permission like the COLUMN_ ones.
            Grid_Columns.TaxEmployerID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.TAXEMPLOYERID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxEmploymentID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.TAXEMPLOYMENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.TAXRETURNID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here the captioned columns use Write permission and the "TDO Submissions"
            ' group; the number after the four False flags is set only on some Text columns (30
            ' here, 50, 3, 79 and 20 elsewhere).
            Grid_Columns.TaxPeriodName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.TAXPERIODNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Tax Period", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, 30, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompositeIncomeTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.COMPOSITEINCOMETYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Income Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only Text column aligned MiddleRight, matching the right-aligned amount columns
            ' that follow it.
            Grid_Columns.CurrencyCode = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.CURRENCYCODE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The custom pattern groups digits in threes and always shows two decimals, so 1234.5
            ' appears as 1,234.50; "n2" is the .NET standard number format with two decimals,
            ' which gives the same text for that value under a culture with comma grouping.
            Grid_Columns.IncomeAmt = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.INCOMEAMT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Gross Income", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' vbCrLf splits the header over two lines; width 90 and both format strings match
            ' Gross Income.
            Grid_Columns.TaxAmt = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.TAXAMT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "Tax" & vbCrLf & "Withheld", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' A 5-wide separator between the original-currency amounts and the exchange rate with
            ' its USD amounts; the name is used as it stands.
            Grid_Columns.PostSeparator116305 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator116305", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Text column with no format strings, so its value is shown as text rather than
            ' formatted as a number like the amounts around it.
            Grid_Columns.ExchangeRateText = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.EXCHANGERATETEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Exchange" & vbCrLf & "Rate", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same width, alignment and format strings as Gross Income, so the original and USD
            ' amounts line up in the same style.
            Grid_Columns.USDIncomeAmt = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.USDINCOMEAMT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "USD" & vbCrLf & "Gross Income", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.USDTaxAmt = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.USDTAXAMT, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, "USD" & vbCrLf & "Tax Withheld", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' Pinned right along with the two columns after it, so this separator marks off the
            ' fixed right-hand block from the columns that scroll.
            Grid_Columns.PreSeparator122502 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator122502", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Status stays visible at the right edge whatever the horizontal scroll position,
            ' because it is pinned right.
            Grid_Columns.QuestionStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.QUESTIONSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The only Button column, the only captioned column at Read rather than Write
            ' permission, and the only one with True in the first flag position; its name is a
            ' GRID_-prefixed literal rather than a field constant.
            Grid_Columns.EditTaxEmploymentButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITTAXEMPLOYMENTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Receives the Grid_Columns type rather than column instances, so every shared column
            ' property above must already be assigned; the TaxEmploymentID field constant passed
            ' here is the same one used for the TaxEmploymentID column.
            Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TaxEmployment_List.Fields.TAXEMPLOYMENTID, RalnoRo.WinForms.Security.PermissionType.Read, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

        ''' <summary>
        ''' The column properties are Shared, so every Fields instance writes into the same set;
        ''' after several instances are constructed, the structure holds the columns from the most
        ''' recent one.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The four ID properties are filled only with Numeric, uncaptioned columns in the
            ''' constructor.
            ''' </summary>
            Public Shared Property TaxEmployerID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TaxEmploymentID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TaxReturnID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TaxPeriodName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CompositeIncomeTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CurrencyCode As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IncomeAmt As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TaxAmt As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Separator entries are ordinary GridColumn properties too; where each is declared
            ''' within the structure matches where its separator falls in the column sequence the
            ''' constructor builds.
            ''' </summary>
            Public Shared Property PostSeparator116305 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ExchangeRateText As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property USDIncomeAmt As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property USDTaxAmt As RalnoRo.WinForms.Controls.Grids.GridColumn


            ''' <summary>
            ''' This and the two properties after it hold the right-pinned columns.
            ''' </summary>
            Public Shared Property PreSeparator122502 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property QuestionStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Holds the right-pinned "&gt;&gt;" button column, the last column assigned before the
            ''' grid is created.
            ''' </summary>
            Public Shared Property EditTaxEmploymentButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

#Region " RalnoRo Framework Interface Variables "

        ''' <summary>
        ''' The two header properties filled in by the constructor satisfy IFields; the user info
        ''' label below also implements IFields but is not assigned here.
        ''' </summary>
        Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Left as Nothing by this constructor.
        ''' </summary>
        Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Starts with a fixed value, unlike the state properties below, which start as Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4831
        ''' <summary>
        ''' Assigned in the constructor with the name "CancelButton" and the caption "&amp;Close".
        ''' </summary>
        Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Property Main_AddTaxEmploymentButton As RalnoRo.WinForms.Controls.Buttons.Button
        Property Main_TaxEmployerIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Property Main_TaxEmployerIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Nullable so that Nothing can mean the value has not been set yet, separate from an
        ''' explicit True or False.
        ''' </summary>
        Public Property HasTaxEmployment As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        ''' <summary>
        ''' A return ID value for the screen, distinct from Grid_Columns.TaxReturnID, which is the
        ''' column definition for that field.
        ''' </summary>
        Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' Also nullable, so Nothing here stays apart from an explicit False.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        ''' <summary>
        ''' Created last in the constructor, after all Grid_Columns properties are assigned.
        ''' </summary>
        Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
#End Region

    End Class

End Namespace
