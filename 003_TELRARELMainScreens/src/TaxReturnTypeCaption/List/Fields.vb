Imports TELRAREL.Main.BAL.Helpers

Namespace TaxReturnTypeCaption.List
    ''' <summary>
    ''' Holds the controls and grid column definitions for the Web Captions list screen. Properties
    ''' with an Implements clause are bound to IFields members, so renaming or retyping them breaks
    ''' the interface. The question, screen, check-box and status filters have no Implements clause
    ''' and are reached only through this class.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor. The constructor's last step,
        ''' Tabs.UseCustomKeyHandlers, is the only code in this class that reads it. Being ReadOnly,
        ''' it cannot change after construction. A Nothing argument is stored and passed on without
        ''' any check here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The three header labels are the only members of this class with an Implements clause.
        ''' Like every property here, each is an auto-property with a public setter, so outside code
        ''' can replace the label after the constructor has built it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Built with a 12-point yellow font, which sets it apart from the 14-point white title
        ''' above it and the 8.25-point white user line below it.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Its caption joins the current user's display name and role, read from WFSV.CurrentUser
        ''' at construction. It is the only header label that sets AutoSize and TextAlignment.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Like the other filter-panel members, it has no Implements clause, so screen code must
        ''' reach it through this class. Its caption "C&amp;lear" puts the ampersand before the l,
        ''' which by the Windows Forms convention marks L as the access key.
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Captioned "&amp;Filter", so F is its access key. None of the three &amp; captions in
        ''' this class share a letter: F here, L on Clear and X on Export.
        ''' </summary>
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' This label and the collapsed one below have the same caption, font and colour. Only the
        ''' vertical TextOrientation on the collapsed one tells them apart.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The "&lt;&lt;" and "&gt;&gt;" buttons mirror the two filter labels, one for each panel
        ''' state. The constructor only creates them; nothing here wires a click to the collapse or
        ''' expand.
        ''' </summary>
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Created with an empty caption, so it shows nothing until other code writes a message
        ''' into it. Its GetFont call is the only one in this class whose second argument is True.
        ''' </summary>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' This is nullable, so Nothing is a legal value, and its default is set here rather than
        ''' in the constructor.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4368
        ''' <summary>
        ''' Assigned near the end of the constructor from a one-item list holding GridTab, so
        ''' GridTab is the strip's only tab when it is built.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

        ''' <summary>
        ''' Named "Grid" and captioned "Web Captions". The Grid control and the TabStrip's second
        ''' argument use the same "Grid" string, so renaming one without the others leaves them out
        ''' of step.
        ''' </summary>
        Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' Its Name is "ExportReport", not the property name, so any code that finds it by Name
        ''' must use that string. IsDataAction is set to False here.
        ''' </summary>
        Public Property ExportReportButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The first of nine filter inputs: six combo boxes, two check boxes and one text box. Each
        ''' has a _Label sibling captioned to match. Its "TDO Version:" label mirrors the visible
        ''' "TDO Version" grid column built from TAXRETURNTYPEFULLNAME.
        ''' </summary>
        Public Property TaxReturnTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property TaxReturnTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Its label "Question Set:" matches the header of the visible QuestionText column, while
        ''' the ID behind it sits in the hidden QuestionID column.
        ''' </summary>
        Public Property QuestionIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property QuestionIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Captioned "Screen:" on the panel, while the matching visible grid column is headed "Web
        ''' Screen" and the ID column ScreenID is hidden.
        ''' </summary>
        Public Property ScreenIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ScreenIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' A check box rather than a combo. Its label reads "Non-Master Only?", and the grid holds
        ''' the matching IsNotMasterCaption value in a hidden CheckBox-type column.
        ''' </summary>
        Public Property IsNotMasterCaptionFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsNotMasterCaptionFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Paired with the hidden IsNotExtraLabel CheckBox column. Its label reads "Excl Extra
        ''' Captions?", so a ticked box reads as excluding rather than including.
        ''' </summary>
        Public Property IsNotExtraLabelFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsNotExtraLabelFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The only free-text filter, and the only one built as a NonMaskedTextBox. No grid column
        ''' here is built from a field with a matching name.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The first of three status combos. Each pairs with a hidden ...StatusID column and a
        ''' visible ...StatusName column whose header repeats the label text, for example "Include
        ''' in Copy?".
        ''' </summary>
        Public Property CopyQuestionInfoStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property CopyQuestionInfoStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Same pattern as the copy-status combo: the label "Include in CCH Export?:" matches the
        ''' two-line header of CCHExportQuestionInfoStatusName.
        ''' </summary>
        Public Property CCHExportQuestionInfoStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property CCHExportQuestionInfoStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Its label ends "CCH Import?:", which only differs from the export label in one word, so
        ''' check the property name rather than the caption when wiring these two.
        ''' </summary>
        Public Property CCHImportQuestionInfoStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property CCHImportQuestionInfoStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Assigned after every Grid_Columns property, because the constructor gives it only the
        ''' Grid_Columns type together with the TAXRETURNTYPECAPTIONID field constant, and no column
        ''' objects.
        ''' </summary>
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Builds every control with fixed captions, fonts and permissions, then builds the grid
        ''' columns, the grid and the tab strip, in that order. Each filter control has a _Label
        ''' sibling, and both get DesignPermissionType Show.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Stored first, although nothing reads it until UseCustomKeyHandlers at the end.
            ' Moving that call earlier in the constructor is fine as long as this assignment and
            ' the Tabs construction both come before it.
            _cfg = configuration

            ' The title is fixed at "Web Captions"; the subtitle label below is created without a
            ' caption.
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Web Captions"
            }

            ' Uses the same GetFont signature as the title with a size of 12. Because no Caption
            ' is set, its text comes from whatever code fills it later.
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = System.Drawing.Color.Yellow
            }

            ' The caption is read once, when the fields are built, so a later change to
            ' CurrentUser does not update it. In VB the & operator turns a Nothing string into an
            ' empty one, so a missing name or role leaves " - " with one side blank instead of
            ' failing. AutoSize is off so the label keeps its laid-out width, which gives the
            ' TopRight alignment room to take effect.
            Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
                .ForeColor = System.Drawing.Color.White,
                .TextAlignment = System.Drawing.ContentAlignment.TopRight
            }

            ' Uses the default orientation, unlike its collapsed twin below. Both use the 14-point
            ' size also used for the header title.
            Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White
            }

            ' This has the same caption as the expanded label but vertical text, giving one label
            ' for each panel state.
            Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .TextOrientation = System.Windows.Forms.Orientation.Vertical
            }

            ' The collapse and expand buttons share height 29 with the Filter, Clear and Export
            ' buttons.
            Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            ' Captioned ">>", the reverse of the collapse button. Which of the pair is visible at
            ' a given time is decided outside this class.
            Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' By the Windows Forms convention, the ampersand in "&Filter" marks F as the access
            ' key, so F must not be reused in another caption on this screen.
            Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            ' "C&lear" puts the access key on the l. C, the first letter, would not work with Alt
            ' here, because it is not marked.
            Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' The validation label starts with no text and uses a yellow foreground that differs
            ' from the white used elsewhere on the panel.
            Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "",
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
            }

            ' The filter panel labels get DesignPermissionType Show, while the three header labels
            ' keep their default.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' The collapsed label needs the same Show permission as the expanded one. Otherwise
            ' one of the panel's two states would lose its caption while the other kept it.
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' Gets Show like the two filter captions, so validation messages written into it are
            ' not hidden by default permissions.
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' Built with Name and Caption only. Its security group is assigned on the next
            ' statement, outside the object initializer.
            Me.GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
                .Name = "Grid",
                .Caption = "Web Captions"
            }

            ' The same literal is later given to the export button, every column that has a header
            ' and the Grid constructor. Mistyping it here alone would give the tab a different
            ' group from the grid it hosts.
            Me.GridTab.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' The export button carries the same security group as the tab and grid, and it is
            ' named "ExportReport" rather than after its property.
            Me.ExportReportButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False
            }

            ' Assigned after construction, just as the tab's group was. The button's initializer
            ' sets only caption, name, height and IsDataAction.
            Me.ExportReportButton.ControlPermissions.SecurityGroup = "TDO Version and Captions"

            ' Each filter control's Name repeats its property name, and IsFilter marks it as a
            ' filter input.
            Me.TaxReturnTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TaxReturnTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' This is the first of eighteen identical permission lines, one for each filter
            ' control and one for each label. Omitting one leaves that control on its default
            ' permission, unlike its neighbours.
            Me.TaxReturnTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            ' Filter labels are flagged IsFilterLabel and drawn in white to match the rest of the
            ' filter panel text.
            Me.TaxReturnTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "TDO Version:"}
            ' The label gets its own Show permission separately from its combo box. The two are
            ' distinct objects, and setting one does not set the other.
            Me.TaxReturnTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' Built exactly like the TDO Version combo apart from Name. The Name string must match
            ' the property name, by the pattern noted above.
            Me.QuestionIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "QuestionIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.QuestionIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.QuestionIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Question Set:"}
            Me.QuestionIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' Combo box for screens, again with height 23, which is shorter than the 29 used for
            ' the panel buttons.
            Me.ScreenIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ScreenIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ScreenIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.ScreenIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Screen:"}
            Me.ScreenIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' Check boxes take the same IsFilter flag and height 23 as the combo boxes, so code
            ' that gathers filter inputs by that flag treats them alike.
            Me.IsNotMasterCaptionFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsNotMasterCaptionFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsNotMasterCaptionFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.IsNotMasterCaptionFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Non-Master Only?:"}
            Me.IsNotMasterCaptionFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' The second check-box filter. Its label caption abbreviates "Exclude" to "Excl",
            ' while the other eight labels spell their words out.
            Me.IsNotExtraLabelFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsNotExtraLabelFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsNotExtraLabelFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.IsNotExtraLabelFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Excl Extra Captions?:"}
            Me.IsNotExtraLabelFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' The text box joins the filter set through IsFilter, like the combo boxes and check
            ' boxes.
            Me.DBSearchTextFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.DBSearchTextFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' The three status combos that follow repeat one shape: a combo box with IsFilter and
            ' height 23, then a white label ending in "?:", each with Show permission.
            Me.CopyQuestionInfoStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CopyQuestionInfoStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.CopyQuestionInfoStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.CopyQuestionInfoStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Include in Copy?:"}
            Me.CopyQuestionInfoStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' Its Name includes the CCHExport prefix, distinguishing it from the import combo two
            ' statements later. The two Names differ only in Export versus Import.
            Me.CCHExportQuestionInfoStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CCHExportQuestionInfoStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.CCHExportQuestionInfoStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.CCHExportQuestionInfoStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Include in CCH Export?:"}
            Me.CCHExportQuestionInfoStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' The last filter pair. Any new filter added after it needs both the control and the
            ' _Label with IsFilterLabel, white text and Show permission to match the others.
            Me.CCHImportQuestionInfoStatusIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CCHImportQuestionInfoStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.CCHImportQuestionInfoStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
            Me.CCHImportQuestionInfoStatusIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Include in CCH Import?:"}
            Me.CCHImportQuestionInfoStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show

            ' These six bookkeeping columns are created with Hide permission and no header text,
            ' so they never appear as user columns.
            Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here to COLUMN_ERRORTEXT, every bookkeeping column uses the literal name that
            ' matches its property, type Text, no header, no width, no pin, Hide permission and no
            ' security group.
            Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Positional arguments in these calls line up across all columns. Going by the visible
            ' ones, the third carries header text, the fourth a width, the fifth the pin side, the
            ' sixth the permission, the fourteenth the security group and the nineteenth the
            ' content alignment.
            Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Built identically to COLUMN_ISDELETED apart from its name string. Those two name
            ' strings are the only difference between the bookkeeping columns other than
            ' COLUMN_ERRORBUTTON.
            Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike its neighbours, the error button column has width 21 and is pinned left, yet
            ' it is still created hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The last bookkeeping column. After this, names come from field constants rather than
            ' literals.
            Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Data columns take their names from the TaxReturnTypeCaption_All.Fields constants, so
            ' they follow any change there. The bookkeeping columns above and the button columns
            ' below use literal names instead.
            Grid_Columns.CaptionID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.CAPTIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The first of three hidden status ID columns. Each has a visible ...StatusName
            ' partner later on whose header matches one of the three status filter labels.
            Grid_Columns.CCHExportQuestionInfoStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.CCHEXPORTQUESTIONINFOSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden TextBox-type column for the import status ID. The field constant on the Silos
            ' class supplies its name, so a typo would fail at compile time rather than at
            ' runtime.
            Grid_Columns.CCHImportQuestionInfoStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.CCHIMPORTQUESTIONINFOSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden copy-status ID. Its visible partner, CopyQuestionInfoStatusName, shows the
            ' name text under a two-line header.
            Grid_Columns.CopyQuestionInfoStatusID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.COPYQUESTIONINFOSTATUSID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Must be assigned before EditHelpTextButton, whose constructor receives this column
            ' object as its last argument. If that order were reversed, the first Fields would
            ' pass Nothing and later ones would pass the previous instance's column.
            Grid_Columns.HasScreenControlID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.HASSCREENCONTROLID, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden ID for help text. The visible CheckBox column HasHelpTextID, added further
            ' down, is a separate field.
            Grid_Columns.HelpTextID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.HELPTEXTID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' One of three hidden CheckBox-type data columns, along with HasScreenControlID and
            ' IsNotMasterCaption. The remaining hidden data columns use TextBox, apart from
            ' MasterCaption, which uses Text.
            Grid_Columns.IsNotExtraLabel = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.ISNOTEXTRALABEL, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Backs the "Non-Master Only?" check-box filter. It is created with Hide permission,
            ' so the flag is never shown to the user directly.
            Grid_Columns.IsNotMasterCaption = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.ISNOTMASTERCAPTION, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only hidden data column of type Text rather than TextBox or CheckBox among those
            ' built from field constants before TaxReturnTypeFullName.
            Grid_Columns.MasterCaption = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.MASTERCAPTION, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden QuestionID, paired with the visible QuestionText column headed "Question
            ' Set".
            Grid_Columns.QuestionID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.QUESTIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden ScreenID, paired with the visible ScreenFullCaption column headed "Web
            ' Screen".
            Grid_Columns.ScreenID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.SCREENID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same TAXRETURNTYPECAPTIONID constant is the one column name passed directly to
            ' the Grid constructor, apart from the Grid_Columns type itself.
            Grid_Columns.TaxReturnTypeCaptionID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.TAXRETURNTYPECAPTIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden TaxReturnTypeID, whose readable name appears in the TaxReturnTypeFullName
            ' column headed "TDO Version".
            Grid_Columns.TaxReturnTypeID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.TAXRETURNTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The last hidden data column. Every column from here on has Read or Show permission
            ' unless it is set to Hide, as Caption and InternalNotes are.
            Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' "TDO Version and Captions" is a plain string repeated on the tab, the export button,
            ' every visible column and the grid, with no shared constant. Renaming the group means
            ' changing every copy.
            Grid_Columns.TaxReturnTypeFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.TAXRETURNTYPEFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "TDO Version", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 37, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Read permission with header "Question Set". Its eleventh argument, 24, differs from
            ' the 37 used for TDO Version. Like the other visible text columns, it leaves the
            ' width argument empty.
            Grid_Columns.QuestionText = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.QUESTIONTEXT, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Question Set", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 24, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Headed "Web Screen", although the filter label for the same data reads "Screen:".
            ' Its eleventh argument is 100.
            Grid_Columns.ScreenFullCaption = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.SCREENFULLCAPTION, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Web Screen", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 100, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Headed "Field Name", although it is built from the COLUMNNAME field. Its eleventh
            ' argument, 128, is the largest in this class.
            Grid_Columns.ColumnName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.COLUMNNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Field Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 128, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible as "Caption", while the Caption column built on the next statement is
            ' hidden. The grid shows this short form rather than the full text.
            Grid_Columns.ShortCaption = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.SHORTCAPTION, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Caption", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden full caption alongside the visible ShortCaption. InternalNotes and
            ' ShortInternalNotes follow the same visible-short, hidden-full pattern.
            Grid_Columns.Caption = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.CAPTION, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A PreSeparator-type column with width 5, Read permission, and neither header nor
            ' security group. It sits just before HasHelpTextID and sets that column apart from
            ' the text columns before it.
            Grid_Columns.PreSeparator133561 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator133561", RalnoRo.WinForms.Controls.Grids.ColumnType.PreSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header across two lines. This column also has a fixed width of 60
            ' and centred content, unlike the left-aligned text columns.
            Grid_Columns.HasHelpTextID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.HASHELPTEXTID, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Has" & vbCrLf & "Help Text?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The second PreSeparator, built exactly like the first apart from its name. It sits
            ' before the group of three status name columns.
            Grid_Columns.PreSeparator131302 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PreSeparator131302", RalnoRo.WinForms.Controls.Grids.ColumnType.PreSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf breaks each of these three status headers into two lines.
            Grid_Columns.CopyQuestionInfoStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.COPYQUESTIONINFOSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Include in" & vbCrLf & "Copy?", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "Include in" & vbCrLf & "CCH Export?" gives a header of "Include in", a line break,
            ' then "CCH Export?". Its eleventh argument is 35, like its two neighbours.
            Grid_Columns.CCHExportQuestionInfoStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.CCHEXPORTQUESTIONINFOSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Include in" & vbCrLf & "CCH Export?", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same shape as the export status column. Only the field constant and the last word of
            ' the header differ.
            Grid_Columns.CCHImportQuestionInfoStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.CCHIMPORTQUESTIONINFOSTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Include in" & vbCrLf & "CCH Import?", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible short notes with header "Internal Notes". Its eleventh argument, 103, is the
            ' same as ShortCaption's.
            Grid_Columns.ShortInternalNotes = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.SHORTINTERNALNOTES, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Internal Notes", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The full notes stay hidden with Hide permission and no header, matching how the full
            ' Caption is handled.
            Grid_Columns.InternalNotes = New RalnoRo.WinForms.Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.INTERNALNOTES, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Button column pinned right, 95 wide, with Show permission and the literal name
            ' "GRID_EDITHELPTEXTBUTTON". Its final argument is the HasScreenControlID column
            ' object, which is the only column reference any column here receives.
            Grid_Columns.EditHelpTextButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITHELPTEXTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Help Text >>", 95, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Show, False, False, False, False, Nothing, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasScreenControlID)

            ' Pinned right like the help-text button and 29 wide. Its seventh argument is True,
            ' while every other column in this class passes False there.
            Grid_Columns.EditTaxReturnTypeCaptionButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_EDITTAXRETURNTYPECAPTIONBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Show, True, False, False, False, Nothing, Nothing, Nothing, "TDO Version and Captions", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid is given only the Grid_Columns type, not column instances. Every shared
            ' column property is assigned above this line, and a new column must also be assigned
            ' before this call.
            Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TaxReturnTypeCaption_All.Fields.TAXRETURNTYPECAPTIONID, RalnoRo.WinForms.Security.PermissionType.Show, False, False, True, False, False, False, "TDO Version and Captions", False, Nothing, Nothing, Nothing, False, False)

            ' The list wraps GridTab, which by now has its name, caption and security group. The
            ' "Grid" argument matches that tab's Name.
            Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({Me.GridTab}), "Grid")
            ' Must run after Tabs is assigned on the previous statement, or Tabs would still be
            ' Nothing. This is the only place _cfg is read.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Every column here is Shared, so all Fields instances write to one set of columns.
        ''' Constructing a second Fields replaces the column objects that any earlier instance's
        ''' grid type refers to.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The Shared properties are Nothing until the first Fields constructor assigns them.
            ''' Code that reads Grid_Columns before any Fields exists gets Nothing. Declaration
            ''' order here matches the order of assignment in the constructor.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Start of the hidden data columns. Each takes its name from a
            ''' TaxReturnTypeCaption_All.Fields constant rather than a literal.
            ''' </summary>
            Public Shared Property CaptionID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CCHExportQuestionInfoStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CCHImportQuestionInfoStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CopyQuestionInfoStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Read by the constructor when it builds EditHelpTextButton, so it has to hold a value
            ''' by then.
            ''' </summary>
            Public Shared Property HasScreenControlID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property HelpTextID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsNotExtraLabel As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsNotMasterCaption As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property MasterCaption As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property QuestionID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ScreenID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TaxReturnTypeCaptionID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TaxReturnTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Start of the columns that have headers or separators. Of these, only Caption and
            ''' InternalNotes are set to Hide.
            ''' </summary>
            Public Shared Property TaxReturnTypeFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property QuestionText As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ScreenFullCaption As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ColumnName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortCaption As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property Caption As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Separator columns keep literal names that contain digits. They are built from
            ''' strings, not field constants, so nothing outside this class checks them.
            ''' </summary>
            Public Shared Property PreSeparator133561 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property HasHelpTextID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PreSeparator131302 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CopyQuestionInfoStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CCHExportQuestionInfoStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CCHImportQuestionInfoStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortInternalNotes As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property InternalNotes As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Holds the help-text button column. Its constructor call depends on
            ''' HasScreenControlID being set first.
            ''' </summary>
            Public Shared Property EditHelpTextButton As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The last column declared and the last assigned. The constructor passes True as its
            ''' seventh argument, and no other column gets True there.
            ''' </summary>
            Public Shared Property EditTaxReturnTypeCaptionButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class

End Namespace
