' Builds, in one constructor, the controls for an editing screen for a tax return's dependents:
' header labels, Close, Save and Add Dependent buttons, three yes/no combo boxes with their
' labels, and a grid of dependent rows. Nothing here wires events or loads data; the class only
' creates and configures objects and exposes them as properties. Column definitions sit in shared
' properties of the nested Grid_Columns structure, and all of them are assigned before the Grid is
' built from that structure's type. Most controls and visible columns are tied to the same "TDO
' Submissions" security group, while the hidden bookkeeping columns get none.
Option Strict On

Imports RalnoRo.WinForms.Components
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.FormComponents
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Imports TELRAREL.Common.DAL.Silos

Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_Dependent.Editor

	''' <summary>
	''' Exposes the header labels through IFields so a shared screen frame can reach them. Every
	''' other control is a plain public property that the constructor fills.
	''' </summary>
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

		''' <summary>
		''' ReadOnly, so only the constructor assigns it. It holds the Configuration passed in for
		''' the lifetime of the instance.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

		''' <summary>
		''' The constructor does not create this label, unlike the title and subtitle, so it stays
		''' Nothing until something assigns it.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

		''' <summary>
		''' Starts with a fixed value. The nullable properties below start as Nothing instead.
		''' </summary>
		Public Property AppScreenID As Integer? = 4826

		Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Property Main_AddTaxDependentButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Property ClientID As Integer? = Nothing

		''' <summary>
		''' These nullable Booleans have three states. Nothing means "not set" and differs from
		''' False, so a check such as "If HasTaxDependent Then" treats Nothing as not true, and code
		''' that must tell unset from False needs HasValue.
		''' </summary>
		Public Property HasTaxDependent As Boolean? = Nothing

		Public Property InclSpouse_IsNotNo As Boolean? = Nothing

		Public Property IsNotValidNationality As Boolean? = Nothing

		Public Property SpouseGreenCardYNAnswerID_IsNo As Boolean? = Nothing

		Public Property SpouseNationalityTypeID_IsOther As Boolean? = Nothing

		Public Property TaxReturnID As Integer? = Nothing

		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

		'**********************************************

		Public Property DependentYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property DependentYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

		Public Property HOHContributionYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property HOHContributionYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

		Public Property SpouseDependentYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

		Public Property SpouseDependentYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

		'**********************************************

		Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

		''' <summary>
		''' Holds one GridColumn per grid column as Shared properties. The values therefore belong
		''' to the type, not to a Fields instance, and each new Fields overwrites them for every
		''' reader. The Grid receives this structure's type in the constructor's last step.
		''' </summary>
		Friend Structure Grid_Columns

			''' <summary>
			''' The six COLUMN_ entries are bookkeeping columns. All are hidden, unpinned text
			''' columns with no caption or security group, except COLUMN_ERRORBUTTON, which is
			''' pinned left.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn

			Public Shared Property COLUMN_HASCHANGED As GridColumn

			Public Shared Property COLUMN_ISDELETED As GridColumn

			Public Shared Property COLUMN_ERRORFLAG As GridColumn

			Public Shared Property COLUMN_ERRORBUTTON As GridColumn

			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' The three ID columns use TaxDependent_List field constants as names, so they line up
			''' with the data source's field names. They are numeric and hidden.
			''' </summary>
			Public Shared Property TaxDependentID As GridColumn

			Public Shared Property TaxReturnID As GridColumn

			Public Shared Property TrafficLightID As GridColumn

			Public Shared Property FirstName As GridColumn

			Public Shared Property MiddleName As GridColumn

			Public Shared Property LastName As GridColumn

			Public Shared Property CompositeRelationshipText As GridColumn

			Public Shared Property BirthDate As GridColumn

			Public Shared Property DependentAge As GridColumn

			Public Shared Property USCitizen_YNAnswerName As GridColumn

			Public Shared Property GreenCard_YNAnswerName As GridColumn

			Public Shared Property SocialSecurityNo As GridColumn

			Public Shared Property Contribution_YNAnswerName As GridColumn

			Public Shared Property FTE_YNAnswerName As GridColumn

			Public Shared Property Household_YNAnswerName As GridColumn

			Public Shared Property HouseholdDays As GridColumn

			Public Shared Property StartDate As GridColumn

			Public Shared Property EndDate As GridColumn

			Public Shared Property LivedWith_YNAnswerName As GridColumn

			Public Shared Property IsHeadOfHouseholdQualifyingDependent As GridColumn

			Public Shared Property IsChildTaxCreditQualifyingDependent As GridColumn

			''' <summary>
			''' The digits in this name are part of the literal column name in the constructor; keep
			''' the two in step.
			''' </summary>
			Public Shared Property PreSeparator122452 As GridColumn

			Public Shared Property QuestionStatusName As GridColumn

			''' <summary>
			''' Its column name, "GRID_EDITTAXDEPENDENTBUTTON", differs from this property name. Any
			''' lookup by name must use the string from the constructor.
			''' </summary>
			Public Shared Property EditTaxDependentButton As GridColumn

		End Structure

		''' <summary>
		''' Creates every control and column in a fixed order. The header labels and buttons come
		''' first, then each combo box before its label, then all Grid_Columns entries, and the Grid
		''' last so that the shared column properties are already filled when it gets the
		''' structure's type.
		''' </summary>
		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' The title gets a 14-point font with both style flags False, white text and a fixed
			' caption. The subtitle below uses 12-point yellow text and gets no caption here.
			Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Font = StyleHelper.GetFont(14.0F, False, False),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Dependents"
			}

			Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Font = StyleHelper.GetFont(12.0F, False, False),
				.ForeColor = System.Drawing.Color.Yellow
			}

			' Close is the only button without a security group or IsDataAction. Like Save, it is
			' 29 high with DefaultTabStop turned off, while Add Dependent is 23 high.
			Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
				.Name = "CancelButton",
				.Caption = "&Close",
				.Height = 29,
				.DefaultTabStop = False
			}

			' IsDataAction together with the security group set just after it separates Save from
			' the Close button, which has neither.
			Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False
			}

			Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			' Given a Name for lookup and the same security group as Save. Its height of 23
			' matches the combo boxes rather than the 29 of the main buttons.
			Me.Main_AddTaxDependentButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
				.Caption = "&Add Dependent",
				.Name = "AddTaxDependent",
				.Height = 23,
				.IsDataAction = True
			}

			Me.Main_AddTaxDependentButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			' Each of the three combo boxes follows one pattern: a Name equal to its property
			' name, height 23, the "TDO Submissions" group, and DesignPermissionType Editable. Its
			' label then gets only a caption and the group.
			Me.DependentYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
				.Name = "DependentYNAnswerIDComboBox",
				.Height = 23
			}

			Me.DependentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			Me.DependentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

			Me.DependentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Dependents?:"
			}

			' The label shares its combo box's security group but gets no DesignPermissionType, so
			' only the combo box is marked Editable at design level.
			Me.DependentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			Me.HOHContributionYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
				.Name = "HOHContributionYNAnswerIDComboBox",
				.Height = 23
			}

			Me.HOHContributionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			Me.HOHContributionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			' The label is created right after the combo's permission lines, with no blank line,
			' but the order of steps matches the other two combo boxes.
			Me.HOHContributionYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "HOH Contributed 50% Costs?:"
			}

			Me.HOHContributionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			Me.SpouseDependentYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
				.Name = "SpouseDependentYNAnswerIDComboBox",
				.Height = 23
			}

			Me.SpouseDependentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			Me.SpouseDependentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			Me.SpouseDependentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Spouse Dependents Claimed?:"
			}

			Me.SpouseDependentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' Every GridColumn call passes 25 positional arguments. The first is the column name,
			' the second the column type, the third the header caption, the fifth the pin
			' position, the sixth the permission, the fourteenth the security group and the
			' nineteenth the alignment. No call here fills both the fourth and the eleventh
			' argument.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The only column pinned left, and the only bookkeeping column with a value, 21, in
			' the fourth argument. It stays hidden like the rest.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.TaxDependentID = New GridColumn(TaxDependent_List.Fields.TAXDEPENDENTID, ColumnType.NumericColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.TaxReturnID = New GridColumn(TaxDependent_List.Fields.TAXRETURNID, ColumnType.NumericColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.TrafficLightID = New GridColumn(TaxDependent_List.Fields.TRAFFICLIGHTID, ColumnType.NumericColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Visible data columns are ReadOnly and carry the "TDO Submissions" group. Text
			' columns like this one put a number in the eleventh argument (50 here, 25 for the
			' middle name, 100 for the relationship) and leave the fourth empty. vbCrLf splits the
			' caption over two header lines.
			Grid_Columns.FirstName = New GridColumn(TaxDependent_List.Fields.FIRSTNAME, ColumnType.TextColumn, "First" & vbCrLf & "Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.MiddleName = New GridColumn(TaxDependent_List.Fields.MIDDLENAME, ColumnType.TextColumn, "Middle" & vbCrLf & "Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.LastName = New GridColumn(TaxDependent_List.Fields.LASTNAME, ColumnType.TextColumn, "Last" & vbCrLf & "Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.CompositeRelationshipText = New GridColumn(TaxDependent_List.Fields.COMPOSITERELATIONSHIPTEXT, ColumnType.TextColumn, "Relationship", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Date-style columns are declared as TextColumn but pass "dd MMM yyyy" in the
			' twenty-third and twenty-fourth arguments, giving a two-digit day, abbreviated month
			' name and four-digit year. They are centred, with 90 in the fourth argument.
			Grid_Columns.BirthDate = New GridColumn(TaxDependent_List.Fields.BIRTHDATE, ColumnType.TextColumn, "Birth Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

			' "n0" is the .NET number format with group separators and no decimals. Under an en-US
			' culture, 1234 shows as "1,234" and 12.6 rounds to "13". The value is right-aligned,
			' with 60 in the fourth argument.
			Grid_Columns.DependentAge = New GridColumn(TaxDependent_List.Fields.DEPENDENTAGE, ColumnType.NumericColumn, "Age" & vbCrLf & "On 31 Dec", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			Grid_Columns.USCitizen_YNAnswerName = New GridColumn(TaxDependent_List.Fields.USCITIZEN_YNANSWERNAME, ColumnType.TextColumn, "Holds US" & vbCrLf & "Citizenship?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.GreenCard_YNAnswerName = New GridColumn(TaxDependent_List.Fields.GREENCARD_YNANSWERNAME, ColumnType.TextColumn, "Green Card" & vbCrLf & "Holder?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The eleventh argument is 11 here. The yes/no answer columns around it use 15.
			Grid_Columns.SocialSecurityNo = New GridColumn(TaxDependent_List.Fields.SOCIALSECURITYNO, ColumnType.TextColumn, "Social Security No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 11, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.Contribution_YNAnswerName = New GridColumn(TaxDependent_List.Fields.CONTRIBUTION_YNANSWERNAME, ColumnType.TextColumn, "Contributed" & vbCrLf & "min 50% Costs?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.FTE_YNAnswerName = New GridColumn(TaxDependent_List.Fields.FTE_YNANSWERNAME, ColumnType.TextColumn, "In Full Time" & vbCrLf & "Education?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.Household_YNAnswerName = New GridColumn(TaxDependent_List.Fields.HOUSEHOLD_YNANSWERNAME, ColumnType.TextColumn, "Household" & vbCrLf & "Member?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Uses the same numeric pattern as the age column: NumericColumn, "n0" formatting,
			' right alignment and 60 in the fourth argument.
			Grid_Columns.HouseholdDays = New GridColumn(TaxDependent_List.Fields.HOUSEHOLDDAYS, ColumnType.NumericColumn, "Resident" & vbCrLf & "Days", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			Grid_Columns.StartDate = New GridColumn(TaxDependent_List.Fields.STARTDATE, ColumnType.TextColumn, "Start Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

			Grid_Columns.EndDate = New GridColumn(TaxDependent_List.Fields.ENDDATE, ColumnType.TextColumn, "End Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

			Grid_Columns.LivedWith_YNAnswerName = New GridColumn(TaxDependent_List.Fields.LIVEDWITH_YNANSWERNAME, ColumnType.TextColumn, "Lived With" & vbCrLf & "min 6 Months?", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The two qualifying-dependent flags are CheckboxColumns, centred and ReadOnly, so
			' they display the value without letting it be edited in the grid.
			Grid_Columns.IsHeadOfHouseholdQualifyingDependent = New GridColumn(TaxDependent_List.Fields.ISHEADOFHOUSEHOLDQUALIFYINGDEPENDENT, ColumnType.CheckboxColumn, "HOH Qualifying" & vbCrLf & "Dependent?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsChildTaxCreditQualifyingDependent = New GridColumn(TaxDependent_List.Fields.ISCHILDTAXCREDITQUALIFYINGDEPENDENT, ColumnType.CheckboxColumn, "CTC Qualifying" & vbCrLf & "Dependent?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' A Separator column pinned right with 5 in the fourth argument. Declared before
			' Status and the edit button, it is the first of the three right-pinned columns.
			Grid_Columns.PreSeparator122452 = New GridColumn("PreSeparator122452", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Pinned right together with the separator and the edit button, so the three stay
			' grouped at the right edge.
			Grid_Columns.QuestionStatusName = New GridColumn(TaxDependent_List.Fields.QUESTIONSTATUSNAME, ColumnType.TextColumn, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The only visible column marked Editable and the only one passing True as the seventh
			' argument. Its caption is ">>" with 29 in the fourth argument, and it shares the
			' grid's security group.
			Grid_Columns.EditTaxDependentButton = New GridColumn("GRID_EDITTAXDEPENDENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Hands the Grid the Grid_Columns type rather than a list of columns, so the column
			' set it can see is whatever the shared properties hold after the assignments above.
			' The TAXDEPENDENTID constant passed here is the same one that names the hidden
			' TaxDependentID column, and the grid itself is Editable under "TDO Submissions".
			Me.Grid = New Grids.Grid("Grid", GetType(Fields.Grid_Columns), TaxDependent_List.Fields.TAXDEPENDENTID, PermissionType.Editable, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
		End Sub

	End Class

End Namespace
