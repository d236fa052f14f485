' Holds a screen's controls and its record values as settable properties, so code working with the
' screen can reach its labels, tabs, buttons and values through one object. The class contains no
' logic. It is partial, and none of its auto-implemented properties has an initializer, so each
' starts as Nothing.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Enums

Namespace Project.Details

  Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' ReadOnly, so it can be assigned only where it is declared or in a constructor of this class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Among the properties in this part, only these three header labels are declared as
    ''' implementing IFields; the others are reached through this class itself.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nothing here means no value has been set, which is distinct from zero.
    ''' </summary>
    Public Property AppScreenID As Integer?

    ''' <summary>
    ''' The tab and button properties all stay Nothing until they are assigned, so reading one
    ''' before then yields Nothing.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
    Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ProjectActionTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ClientExtensionTypeTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property Project_RelatedTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property Project_ChildTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ProjectQualityTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property LegacyProjectTab As RalnoRo.WinForms.Layout.Tabs.Tab

    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    Public Property ProjectActionSaveButton As Buttons.Button
    Public Property ProjectActionCancelButton As Buttons.Button
    Public Property EditProjectButton As Buttons.Button
    Public Property AddProjectActionButton As Buttons.Button
    Public Property AddTimesheetButton As Buttons.Button
    Public Property AddProjectButton As Buttons.Button
    Public Property ViewTaxReturnButton As Buttons.Button
    Public Property EditLegacyProjectButton As Buttons.Button
    Public Property DeleteProjectButton As Buttons.Button
    Public Property Main_EditParentProjectButton As Buttons.Button
    Public Property Main_EditClientButton As Buttons.Button
    Public Property ClientExtensionType_AddClientExtensionTypeButton As Buttons.Button

    ''' <summary>
    ''' Each value is nullable, so a Boolean? such as HasTaxReturn holds True, False or Nothing, and
    ''' Nothing is not the same as False.
    ''' </summary>
    Public Property AssignedToTeamRoleID As Integer?
    Public Property ClientID As Integer?
    Public Property CompositeTaxYearTo As Integer?
    Public Property HasChildProject As Boolean?
    Public Property HasLegacyProject As Boolean?
    Public Property HasParentProject As Boolean?
    Public Property HasRelatedLegacyProject As Boolean?
    Public Property HasRelatedProject As Boolean?
    Public Property HasTaxReturn As Boolean?
    Public Property InHouseKPITrafficLightID As Integer?
    ''' <summary>
    ''' IsComplete and IsNotComplete are separate properties, and nothing here keeps them opposite,
    ''' so both can be True, or both can be Nothing.
    ''' </summary>
    Public Property IsComplete As Boolean?
    Public Property IsNotComplete As Boolean?
    Public Property LegacyProjectID As Integer?
    Public Property ParentProjectID As Integer?
    ''' <summary>
    ''' A String defaults to Nothing, not to an empty string.
    ''' </summary>
    Public Property ProjectAndAffliationFullName As String
    Public Property ProjectID As Integer?
    Public Property ProjectTypeID As Integer?
    Public Property RoleKPITrafficLightID As Integer?

  End Class

End Namespace
