' Keeps references to the controls of a project efficiency details screen so other code can reach
' them through one object: header labels, filter panel buttons and labels, a tab strip with its
' tabs, export buttons, shared filter inputs, and per-tab filter combo boxes. Every property is a
' plain get and set over its own private backing field, with no validation, events or side
' effects, so a read returns exactly the last assigned reference, or Nothing if none was ever
' assigned. Assigning a control only stores the reference; it does not place it on a form, wire
' handlers or change what the user sees. Only the three header label properties are bound to
' IFields, so callers that hold this object as that interface reach those three and nothing else.
' No call order is required: properties can be set and read in any sequence, and setting one never
' touches another.
Imports RalnoRo.WinForms.Controls.Labels

Namespace ProjectEfficiency.Details

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Because _cfg is ReadOnly, Visual Basic allows it to be assigned only in its declaration
        ''' or inside a constructor of this class; once construction finishes, the field cannot be
        ''' pointed at a different Configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Commmon fields on the top of the page"

        ' _____________________ HEADER ______________________________

        Private _HeaderPanelTitleLabel As Label
        ''' <summary>
        ''' Bound to IFields.HeaderPanelTitleLabel by the Implements clause, not by its name, so
        ''' renaming the property keeps the binding. Its type must stay exactly the type declared by
        ''' the interface member, or the clause no longer compiles. The unqualified Label here
        ''' resolves through the Imports at the top of the file.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
            Get
                Return _HeaderPanelTitleLabel
            End Get
            Set(ByVal value As Label)
                _HeaderPanelTitleLabel = value
            End Set
        End Property

        Private _HeaderPanelSubTitleLabel As Label
        ''' <summary>
        ''' Follows the same pattern as the title label: one stored reference, reachable both
        ''' directly and through IFields. Replacing it after the header has been built does not
        ''' carry text from the old label to the new one, and callers that kept the old reference
        ''' keep using the old control.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
            Get
                Return _HeaderPanelSubTitleLabel
            End Get
            Set(ByVal value As Label)
                _HeaderPanelSubTitleLabel = value
            End Set
        End Property

        Private _HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' This is the third and last member in the class that implements IFields. The filter panel
        ''' properties below carry no Implements clause, so they can be reached only through the
        ''' concrete Fields type, never through the interface.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
            Get
                Return _HeaderPanelUserInfoLabel
            End Get
            Set(ByVal value As Label)
                _HeaderPanelUserInfoLabel = value
            End Set
        End Property

        ' _____________________ FILTER PANEL ______________________________

        Private _FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The filter panel buttons spell out the full RalnoRo button namespace because this file
        ''' imports only the Labels namespace. The clear and filter buttons are independent
        ''' references, and this class attaches no Click behaviour to them, so what clearing or
        ''' applying a filter does is decided by the code that handles their events.
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelClearButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelClearButton = value
            End Set
        End Property

        Private _FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelFilterButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelFilterButton = value
            End Set
        End Property

        Private _FilterPanelExpandedFilterLabel As Label
        ''' <summary>
        ''' The expanded and collapsed filter labels are two separate objects rather than one label
        ''' whose text changes. Keeping one visible and the other hidden is left to the caller,
        ''' since these setters do nothing beyond storing the reference.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Label
            Get
                Return _FilterPanelExpandedFilterLabel
            End Get
            Set(ByVal value As Label)
                _FilterPanelExpandedFilterLabel = value
            End Set
        End Property

        Private _FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
            Get
                Return _FilterPanelCollapsedFilterLabel
            End Get
            Set(ByVal value As Label)
                _FilterPanelCollapsedFilterLabel = value
            End Set
        End Property

        Private _FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Collapse and expand are likewise two buttons, not one toggle. Nothing here ties them to
        ''' the labels above or keeps exactly one of them visible, so any such rule must be kept by
        ''' the code that switches the panel state.
        ''' </summary>
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelCollapseButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelCollapseButton = value
            End Set
        End Property

        Private _FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelExpandButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelExpandButton = value
            End Set
        End Property

        Private _Filter_ValidationLabel As Label
        ''' <summary>
        ''' The property performs no validation and sets or clears no text. It only stores and
        ''' returns the label reference, which is Nothing until something assigns it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label
            Get
                Return _Filter_ValidationLabel
            End Get
            Set(ByVal value As Label)
                _Filter_ValidationLabel = value
            End Set
        End Property

        Private _AppScreenID As Nullable(Of Integer)
        ''' <summary>
        ''' AppScreenID is a Nullable(Of Integer), the only member here that is not a control, and
        ''' its HasValue is False before any assignment. For example, after AppScreenID = 12 a read
        ''' gives HasValue True and Value 12. Assigning Nothing sets HasValue back to False, and
        ''' reading .Value in that state throws InvalidOperationException, so callers should test
        ''' HasValue first.
        ''' </summary>
        Public Property AppScreenID As Nullable(Of Integer)
            Get
                Return _AppScreenID
            End Get
            Set(ByVal value As Nullable(Of Integer))
                _AppScreenID = value
            End Set
        End Property

#End Region

#Region "Tabs"

        Private _Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        ''' <summary>
        ''' Tabs holds the strip, while the four tab properties below hold individual Tab objects.
        ''' The setters do not check that an assigned tab belongs to this strip, so the two kinds of
        ''' reference can disagree if they are filled from different sources.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
            Get
                Return _Tabs
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.TabStrip)
                _Tabs = value
            End Set
        End Property

        Private _ProjectEfficiency_ByTeamMemberTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' Each of the four tab references is independent. Assigning one does not select it, add it
        ''' to the strip or change the other three.
        ''' </summary>
        Public Property ProjectEfficiency_ByTeamMemberTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _ProjectEfficiency_ByTeamMemberTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _ProjectEfficiency_ByTeamMemberTab = value
            End Set
        End Property

        Private _ProjectEfficiency_ByClientTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ProjectEfficiency_ByClientTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _ProjectEfficiency_ByClientTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _ProjectEfficiency_ByClientTab = value
            End Set
        End Property

        Private _ProjectEfficiency_ByProjectTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ProjectEfficiency_ByProjectTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _ProjectEfficiency_ByProjectTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _ProjectEfficiency_ByProjectTab = value
            End Set
        End Property

        Private _ProjectEfficiencyTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' Unlike the other three tabs, ProjectEfficiencyTab has no By suffix, but it is still a
        ''' separate Tab reference with the same get and set behaviour.
        ''' </summary>
        Public Property ProjectEfficiencyTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _ProjectEfficiencyTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _ProjectEfficiencyTab = value
            End Set
        End Property

#End Region


#Region "Top Nav Buttons"

        Private _ExportProjectEfficiency_ByTeamMemberButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The four export buttons match the four tab names one for one, but that pairing exists
        ''' only in the names. No code in this class links a button to its tab, so adding another
        ''' tab means adding its export button property separately.
        ''' </summary>
        Public Property ExportProjectEfficiency_ByTeamMemberButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ExportProjectEfficiency_ByTeamMemberButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ExportProjectEfficiency_ByTeamMemberButton = value
            End Set
        End Property

        Private _ExportProjectEfficiency_ByClientButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ExportProjectEfficiency_ByClientButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ExportProjectEfficiency_ByClientButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ExportProjectEfficiency_ByClientButton = value
            End Set
        End Property

        Private _ExportProjectEfficiency_ByProjectButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ExportProjectEfficiency_ByProjectButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ExportProjectEfficiency_ByProjectButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ExportProjectEfficiency_ByProjectButton = value
            End Set
        End Property

        Private _ExportProjectEfficiencyButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' As with the other export buttons, reading this property before it is assigned returns
        ''' Nothing. Code that reaches the button through this object therefore has to run after the
        ''' screen has filled it in, or it gets a NullReferenceException on first use.
        ''' </summary>
        Public Property ExportProjectEfficiencyButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ExportProjectEfficiencyButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ExportProjectEfficiencyButton = value
            End Set
        End Property

#End Region

#Region "Filter Panel"

        Private _DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        ''' <summary>
        ''' The date range pickers and their captions are stored as separate properties, control
        ''' first and then label, which is the pattern used by every shared filter input in this
        ''' region. Nothing here compares the from and to dates, so a from date later than the to
        ''' date is not rejected at this level.
        ''' </summary>
        Public Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _DateFromFilterDatePicker
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _DateFromFilterDatePicker = value
            End Set
        End Property

        Private _DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This caption for the from-date picker is typed with the full Labels namespace, and it is
        ''' the same Label type that the header properties reach through the Imports.
        ''' </summary>
        Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DateFromFilterDatePicker_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _DateFromFilterDatePicker_Label = value
            End Set
        End Property

        Private _DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        ''' <summary>
        ''' The to-date picker is a separate instance from the from-date picker, so replacing one
        ''' reference leaves the other untouched.
        ''' </summary>
        Public Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _DateToFilterDatePicker
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _DateToFilterDatePicker = value
            End Set
        End Property

        Private _DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DateToFilterDatePicker_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _DateToFilterDatePicker_Label = value
            End Set
        End Property

        Private _IsCompleteFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' The complete and not-complete checkboxes are two independent controls rather than one
        ''' tri-state box. Both checked, both unchecked, or one of each can all occur, and this
        ''' class enforces no relation between them.
        ''' </summary>
        Public Property IsCompleteFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
            Get
                Return _IsCompleteFilterCheckBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox)
                _IsCompleteFilterCheckBox = value
            End Set
        End Property
        Private _IsCompleteFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsCompleteFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _IsCompleteFilterCheckBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _IsCompleteFilterCheckBox_Label = value
            End Set
        End Property

        Private _IsNotCompleteFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' Its caption is held in the next property, separate from the box itself, so a caption can
        ''' be replaced without replacing the checkbox.
        ''' </summary>
        Public Property IsNotCompleteFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
            Get
                Return _IsNotCompleteFilterCheckBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox)
                _IsNotCompleteFilterCheckBox = value
            End Set
        End Property
        Private _IsNotCompleteFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsNotCompleteFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _IsNotCompleteFilterCheckBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _IsNotCompleteFilterCheckBox_Label = value
            End Set
        End Property

        Private _TeamMemberUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Each combo box filter is paired with a caption label property. The combo itself is
        ''' stored as-is, with no items, selected value or data source set here, so filling it falls
        ''' to whichever code assigns or loads it.
        ''' </summary>
        Public Property TeamMemberUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _TeamMemberUIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _TeamMemberUIDFilterComboBox = value
            End Set
        End Property

        Private _TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TeamMemberUIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _TeamMemberUIDFilterComboBox_Label = value
            End Set
        End Property

        Private _LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Like the others, the location filter combo is a distinct instance, so selecting a
        ''' location does not affect the team member or office combos through this class.
        ''' </summary>
        Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _LocationIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _LocationIDFilterComboBox = value
            End Set
        End Property

        Private _LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _LocationIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _LocationIDFilterComboBox_Label = value
            End Set
        End Property


        Private _OfficeID_ServiceLineIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' OfficeID_ServiceLineIDFilterComboBox and OfficeIDFilterComboBox are two different combo
        ''' boxes, each with its own caption. Code that reads a selected office must pick the right
        ''' one, because the class gives them no shared value.
        ''' </summary>
        Public Property OfficeID_ServiceLineIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _OfficeID_ServiceLineIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _OfficeID_ServiceLineIDFilterComboBox = value
            End Set
        End Property

        Private _OfficeID_ServiceLineIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OfficeID_ServiceLineIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _OfficeID_ServiceLineIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _OfficeID_ServiceLineIDFilterComboBox_Label = value
            End Set
        End Property

        Private _OfficeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OfficeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _OfficeIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _OfficeIDFilterComboBox = value
            End Set
        End Property

        Private _OfficeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OfficeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _OfficeIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _OfficeIDFilterComboBox_Label = value
            End Set
        End Property


        Private _IsTeamMemberActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        ''' <summary>
        ''' Like the completion checkboxes, the active-team-member checkbox is only stored here. The
        ''' code that reads its checked state decides what an unchecked box means for the filter.
        ''' </summary>
        Public Property IsTeamMemberActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
            Get
                Return _IsTeamMemberActiveFilterCheckBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox)
                _IsTeamMemberActiveFilterCheckBox = value
            End Set
        End Property

        Private _IsTeamMemberActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsTeamMemberActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _IsTeamMemberActiveFilterCheckBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _IsTeamMemberActiveFilterCheckBox_Label = value
            End Set
        End Property


#End Region

#Region "Filter Panel - Project Efficiency"


#Region "Project Efficiency - By Team Member"

        Private _ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Each tab has its own job title group and parent user group combos rather than sharing
        ''' one pair. The same kind of filter on the By Team Member and By Client tabs is therefore
        ''' held in different instances, and a selection on one tab does not carry over to the other
        ''' through these references.
        ''' </summary>
        Public Property ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox = value
            End Set
        End Property

        Private _ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_Label = value
            End Set
        End Property

        Private _ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' This parent user group combo belongs to the By Team Member tab. Its caption follows as a
        ''' separate label property, in the same control-then-label order used above.
        ''' </summary>
        Public Property ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox = value
            End Set
        End Property

        Private _ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_Label = value
            End Set
        End Property

#End Region

#Region "Project Efficiency - By Client"

        Private _ProjectEfficiency_ByClient_ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' The By Client region repeats the per-tab pattern and adds a client combo. The By Project
        ''' region has its own client combo as well, so two ClientID filters exist as separate
        ''' objects with independent selections.
        ''' </summary>
        Public Property ProjectEfficiency_ByClient_ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ProjectEfficiency_ByClient_ClientIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ProjectEfficiency_ByClient_ClientIDFilterComboBox = value
            End Set
        End Property

        Private _ProjectEfficiency_ByClient_ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProjectEfficiency_ByClient_ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ProjectEfficiency_ByClient_ClientIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ProjectEfficiency_ByClient_ClientIDFilterComboBox_Label = value
            End Set
        End Property

        Private _ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' This combo is distinct from
        ''' ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox, even though both filter on
        ''' job title group. The setters would also accept the same control object for both
        ''' properties, in which case the two names would share one selection.
        ''' </summary>
        Public Property ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox = value
            End Set
        End Property

        Private _ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_Label = value
            End Set
        End Property

        Private _ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' This parent user group combo is scoped to the By Client tab and is independent of the By
        ''' Team Member one.
        ''' </summary>
        Public Property ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox = value
            End Set
        End Property

        Private _ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_Label = value
            End Set
        End Property

#End Region

#Region "Project Efficiency - By Project"

        Private _ProjectEfficiency_ByProject_ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' The By Project client combo is a separate instance from the By Client one. These setters
        ''' create no link between the client and project combos, so narrowing projects by a chosen
        ''' client would have to be done by code that handles their events.
        ''' </summary>
        Public Property ProjectEfficiency_ByProject_ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ProjectEfficiency_ByProject_ClientIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ProjectEfficiency_ByProject_ClientIDFilterComboBox = value
            End Set
        End Property

        Private _ProjectEfficiency_ByProject_ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ProjectEfficiency_ByProject_ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ProjectEfficiency_ByProject_ClientIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ProjectEfficiency_ByProject_ClientIDFilterComboBox_Label = value
            End Set
        End Property

        Private _ProjectEfficiency_ByProject_ProjectIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' This is the project combo for the By Project tab, and like every property here it
        ''' returns Nothing until assigned.
        ''' </summary>
        Public Property ProjectEfficiency_ByProject_ProjectIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ProjectEfficiency_ByProject_ProjectIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ProjectEfficiency_ByProject_ProjectIDFilterComboBox = value
            End Set
        End Property

#End Region

#End Region

#Region "Filter Panel - Project Efficiency Filter"

#End Region

#Region "All Grid "

#End Region

    End Class

End Namespace
