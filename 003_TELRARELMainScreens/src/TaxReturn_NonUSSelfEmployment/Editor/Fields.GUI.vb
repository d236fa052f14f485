' Builds and holds the controls for a Non-US Self-Employment Income screen: header labels, save
' and close buttons, an add-business button, a yes/no combo box with its label, and a grid of
' self-employment rows. The constructor creates the controls first and tags most of them with one
' security group. It then fills the shared Grid_Columns properties and builds the Grid last,
' handing it that type. Because the column definitions are Shared, every Fields instance reassigns
' the same slots, so Grid_Columns always holds the columns of the most recently constructed
' instance. The nullable state properties start as Nothing and are not assigned anywhere in this
' file.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Main
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports Label = RalnoRo.WinForms.Controls.Labels.Label
Imports Button = RalnoRo.WinForms.Controls.Buttons.Button
Imports ComboBox = RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons

Namespace TaxReturn_NonUSSelfEmployment.Editor
    ''' <summary>
    ''' The three header label properties satisfy IFields; the other controls are plain public
    ''' properties that callers reach through the concrete type.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Stored once from the constructor argument and ReadOnly, so it cannot be replaced for the
        ''' life of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


#Region "***FIELDS***"

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor does not create this label, unlike the other two header labels, so it
        ''' stays Nothing until something assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' This is a fixed default that is assigned at construction and can be overwritten, since
        ''' the property is settable and nullable.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4929

        ''' <summary>
        ''' Both main buttons are created in the constructor. Save is marked as a data action and
        ''' placed in the security group, while Close gets neither.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button


        ''' <summary>
        ''' Like Save, this button is a data action in the same security group, but it is 23 high
        ''' instead of 29 and keeps its default tab stop.
        ''' </summary>
        Public Property Main_AddTaxSelfEmployment_NonUSButton As Button

#End Region

#Region "***PROPERTIES***"
        ''' <summary>
        ''' Each of these is a nullable Boolean or Integer starting at Nothing, so a consumer can
        ''' tell a value that was never set apart from an explicit False or zero.
        ''' </summary>
        Public Property HasTaxSelfEmployment_NonUS As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
#End Region

#Region "***CONTROLS***"

#Region "*** ComboBoxes ***"

        ''' <summary>
        ''' The label and the combo box are created as a pair and share the security group. Only the
        ''' combo box also gets an explicit design permission of Allow.
        ''' </summary>
        Public Property NonUSSelfEmploymentYNAnswerIDComboBox_Label As Label
        Public Property NonUSSelfEmploymentYNAnswerIDComboBox As ComboBox

#End Region

#Region "***GRIDS***"
        ''' <summary>
        ''' The grid is built at the end of the constructor, after every Grid_Columns property has
        ''' been assigned.
        ''' </summary>
        Public Property Grid As Grid

#End Region

#End Region

        ''' <summary>
        ''' Order matters here: the controls come first, then all column definitions, then the Grid.
        ''' The Grid receives only the Grid_Columns type, so any column it reads from that type
        ''' while it is being constructed must already exist.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .Caption = "Non-US Self-Employment Income"}
            ' The subtitle starts without a caption, and only its font size and colour differ from
            ' the title.
            Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Drawing.Color.Yellow}
            Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' "TDO Submissions" is repeated as a literal on the buttons, the combo box, the label,
            ' the visible columns and the Grid itself, so renaming the group means changing every
            ' occurrence or they split across groups.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            Me.Main_AddTaxSelfEmployment_NonUSButton = New Button With {.Caption = "&Add Self-Employment Business", .Name = "AddTaxSelfEmployment_NonUS", .Height = 23, .IsDataAction = True}
            Me.Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            Me.NonUSSelfEmploymentYNAnswerIDComboBox = New ComboBox With {.Name = "NonUSSelfEmploymentYNAnswerIDComboBox", .Height = 23}
            NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Of the controls created here, only the combo box sets DesignPermissionType.
            NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Allow

            Me.NonUSSelfEmploymentYNAnswerIDComboBox_Label = New Label With {.Caption = "Non-US Self-Employment Income?:"}
            Me.NonUSSelfEmploymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' These six bookkeeping columns are Text, Hidden and use defaults for every optional
            ' argument. COLUMN_ERRORBUTTON differs by taking 21 in the fourth argument and pinning
            ' to the left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Three hidden numeric columns take their names from
            ' TaxSelfEmployment_NonUSList.Fields, so they line up with the list's field names
            ' rather than with literal strings.
            Grid_Columns.TaxReturnID = New GridColumn(TaxSelfEmployment_NonUSList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxSelfEmploymentID = New GridColumn(TaxSelfEmployment_NonUSList.Fields.TAXSELFEMPLOYMENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TaxSelfEmployment_NonUSList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible descriptive columns are ReadOnly and in the security group. A vbCrLf
            ' inside a header text such as "Business" & vbCrLf & "Activity" splits it over two
            ' lines.
            Grid_Columns.CompositeBusinessName = New GridColumn(TaxSelfEmployment_NonUSList.Fields.COMPOSITEBUSINESSNAME, ColumnType.Text, "Business Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompositeBusinessActivityName = New GridColumn(TaxSelfEmployment_NonUSList.Fields.COMPOSITEBUSINESSACTIVITYNAME, ColumnType.Text, "Business" & vbCrLf & "Activity", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 255, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TSJTypeName = New GridColumn(TaxSelfEmployment_NonUSList.Fields.TSJTYPENAME, ColumnType.Text, "Business" & vbCrLf & "Proprietor", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CountryName = New GridColumn(TaxSelfEmployment_NonUSList.Fields.COUNTRYNAME, ColumnType.Text, "Country", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortAddress = New GridColumn(TaxSelfEmployment_NonUSList.Fields.SHORTADDRESS, ColumnType.Text, "Business" & vbCrLf & "Address", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The column type is Text, but it still passes the custom format "dd MMM yyyy" twice:
            ' a two-digit day, an abbreviated month name and a four-digit year.
            Grid_Columns.StartDate = New GridColumn(TaxSelfEmployment_NonUSList.Fields.STARTDATE, ColumnType.Text, "Date Started" & vbCrLf & "Or Incorporated", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Separator columns such as this one take no data field. Each has a unique literal
            ' name and passes 5 in the fourth argument, and they sit between the groups of data
            ' columns.
            Grid_Columns.PreSeparator117195 = New GridColumn("PreSeparator117195", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CurrencyCode = New GridColumn(TaxSelfEmployment_NonUSList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column that passes ColumnSummaryType.Sum. The custom pattern has a
            ' single 0 before the point, so 0.5 shows as 0.50 and 1234567.891 shows as
            ' 1,234,567.89. The standard "n2" format also gives two decimals with group
            ' separators.
            Grid_Columns.Income = New GridColumn(TaxSelfEmployment_NonUSList.Fields.INCOME, ColumnType.Numeric, "Income", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Tax Due uses the same formats as Income but passes ColumnSummaryType.None.
            Grid_Columns.LocalTax = New GridColumn(TaxSelfEmployment_NonUSList.Fields.LOCALTAX, ColumnType.Numeric, "Tax Due", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.PreSeparator117179 = New GridColumn("PreSeparator117179", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "n0" gives group separators and no decimals, so 1500 shows as 1,500 and 12.6 rounds
            ' to 13. The home square-footage column below uses the same setting.
            Grid_Columns.BusinessSqFt = New GridColumn(TaxSelfEmployment_NonUSList.Fields.BUSINESSSQFT, ColumnType.Numeric, "Business" & vbCrLf & "Sq Ft", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.HomeSqFt = New GridColumn(TaxSelfEmployment_NonUSList.Fields.HOMESQFT, ColumnType.Numeric, "Home" & vbCrLf & "Sq Ft", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.PreSeparator117278 = New GridColumn("PreSeparator117278", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Expense_YNAnswerName = New GridColumn(TaxSelfEmployment_NonUSList.Fields.EXPENSE_YNANSWERNAME, ColumnType.Text, "Expenses?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here to the end, the columns are pinned right: this separator, the status and
            ' the edit button.
            Grid_Columns.PreSeparator123228 = New GridColumn("PreSeparator123228", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.QuestionStatusName = New GridColumn(TaxSelfEmployment_NonUSList.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only Button-type column and the only one with PermissionType.Allow and
            ' True in the seventh argument. Its name is a literal rather than a list field, so
            ' anything that finds the column by name must use exactly this string.
            Grid_Columns.EditTaxSelfEmployment_NonUSButton = New GridColumn("GRID_EDITTAXSELFEMPLOYMENT_NONUSBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Allow, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The third argument names the same field as the hidden TaxSelfEmploymentID column,
            ' and the grid passes the same security group string as its columns.
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), TaxSelfEmployment_NonUSList.Fields.TAXSELFEMPLOYMENTID, PermissionType.Allow, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

        ''' <summary>
        ''' This structure is never instantiated here. It serves only as a holder of Shared column
        ''' properties, and its type is passed to the Grid. Friend scope keeps the columns inside
        ''' this assembly, and each constructor run replaces all of them.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TaxSelfEmploymentID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property CompositeBusinessName As GridColumn
            Public Shared Property CompositeBusinessActivityName As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property CountryName As GridColumn
            Public Shared Property ShortAddress As GridColumn
            Public Shared Property StartDate As GridColumn
            Public Shared Property PreSeparator117195 As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property Income As GridColumn
            Public Shared Property LocalTax As GridColumn
            Public Shared Property PreSeparator117179 As GridColumn
            Public Shared Property BusinessSqFt As GridColumn
            Public Shared Property HomeSqFt As GridColumn
            Public Shared Property PreSeparator117278 As GridColumn
            Public Shared Property Expense_YNAnswerName As GridColumn
            Public Shared Property PreSeparator123228 As GridColumn
            Public Shared Property QuestionStatusName As GridColumn
            ''' <summary>
            ''' The declaration order here matches the assignment order in the constructor, running
            ''' from the hidden columns through the visible and separator columns to the
            ''' right-pinned edit button.
            ''' </summary>
            Public Shared Property EditTaxSelfEmployment_NonUSButton As GridColumn
        End Structure

    End Class
End Namespace
