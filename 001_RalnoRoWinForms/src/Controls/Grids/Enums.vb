Namespace Controls.Grids

	''' <summary>
	''' What a grid column shows and edits. The screens name the same kinds in many ways; every
	''' name they use is declared, with the value of its kind.
	''' </summary>
	Public Enum ColumnType
		' Text: a text cell, edited in a text box.
		Text = 0
		TextBox = Text
		[String] = Text
		TextColumn = Text
		TextBoxColumn = Text
		ShortText = Text
		LongText = Text
		NonNumericText = Text
		Alphanumeric = Text
		bt_Text = Text
		StringColumn = Text
		Character = Text
		MaskEdit = Text
		Standard = Text
		IsStandard = Text
		CoreField = Text
		SystemTextBox = Text
		[System] = Text
		Data = Text
		All = Text
		None = Text
		Bound = Text
		BoundText = Text
		UnBound = Text
		UnBoundText = Text
		GridColumn = Text
		[Key] = Text
		ID = Text
		Identifier = Text
		UniqueIdentifier = Text
		GridKeyColumn = Text
		[Date] = Text

		' Read-only text: shown, never edited.
		[ReadOnly] = 1
		TextBox_ReadOnly = [ReadOnly]
		ReadOnlyText = [ReadOnly]
		[Static] = [ReadOnly]
		Label = [ReadOnly]

		' Numeric: right-aligned number, shown with the column's format.
		Numeric = 2
		Number = Numeric
		[Decimal] = Numeric
		NumericControl = Numeric
		[Long] = Numeric
		[Integer] = Numeric
		Nullable_Integer = Numeric
		DoubleNumber = Numeric
		Int = Numeric
		IntegerColumn = Numeric
		NumericColumn = Numeric
		DollarAmount = Numeric
		NumericUpDown = Numeric
		IntegerUpDown = Numeric
		IntLookupValue = Numeric
		Int32 = Numeric
		NumericTextBox = Numeric
		bt_Numeric = Numeric
		Numerical = Numeric
		IDNumber = Numeric
		Integer_ReadOnly = Numeric

		' Check box: a Boolean cell.
		CheckBox = 3
		[Boolean] = CheckBox
		CheckColumn = CheckBox
		CheckBoxColumn = CheckBox
		Bit = CheckBox
		Check = CheckBox
		BooleanColumn = CheckBox
		YesNo = CheckBox
		BooleanCheckBox = CheckBox

		' Combo box: a value chosen from the list given by Grid.SetComboData.
		ComboBox = 4
		DropDown = ComboBox
		DropDownColumn = ComboBox
		Combo = ComboBox
		Lookup = ComboBox
		DropDownList = ComboBox
		ComboBoxColumn = ComboBox

		' Button: raises Grid.ButtonClick with the column name.
		Button = 5
		ButtonColumn = Button
		DeleteButton = Button
		Delete_Button = Button
		Delete = Button
		ImageButton = Button
		EditButton = Button
		Edit = Button
		bt_Button = Button
		UnBoundButton = Button
		NormalButtonColumn = Button
		IsButton = Button
		GridButtonColumn = Button
		CommandButton = Button
		Command = Button
		LinkIcon = Button
		Glyph = Button
		Image = Button
		' A link column with no data of its own (Projects At Risk's ">>") is its button.
		Link = Button
		Hyperlink = Button

		' Drop-down button: a button whose menu items (DropDownButtonMenuItem) raise ButtonClick.
		DropDownButton = 6
		ButtonDropdown = DropDownButton
		DropDownButtonColumn = DropDownButton

		' Separator: a narrow empty column between groups.
		Separator = 7
		ColumnSeparator = Separator
		GridColumnSeparator = Separator
		PreSeparator = Separator
		VerticalSeparator = Separator
		Seperator = Separator
		Spacer = Separator
		Padding = Separator

		' Hidden: data only, never shown.
		Hidden = 8
		HiddenColumn = Hidden
		HiddenText = Hidden
		Hidden_Control = Hidden
		IsHidden = Hidden
		HiddenID = Hidden
	End Enum

	''' <summary>The total shown under a column.</summary>
	Public Enum ColumnSummaryType
		None = 0
		Sum = 1
		Summation = Sum
		Count = 2
		Itemised = 3
		Group = 4
	End Enum

	Public Enum DropDownButtonMenuItemType
		Standard = 0
		Item = Standard
		Normal = Standard
		Button = 1
	End Enum

	''' <summary>Column permission names of one screen; each is the PermissionType of the same value.</summary>
	Public Enum ColumnPermissionType
		Editable = Security.PermissionType.Editable
		View_Only = Security.PermissionType.ViewOnly
	End Enum

	''' <summary>Marks a Grid_Columns holder and its columns; no members.</summary>
	<AttributeUsage(AttributeTargets.Struct Or AttributeTargets.Class Or AttributeTargets.Property)>
	Public Class GridStartupAttribute
		Inherits Attribute
	End Class

End Namespace
