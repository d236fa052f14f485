Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Enums

Namespace Project.Details

  Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' ReadOnly, so it can be assigned only in a constructor or initializer of this partial class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? Implements IFields.AppScreenID

    ''' <summary>
    ''' Inside this class the name Tabs binds to this property, so the tab types here must be
    ''' written with their full namespace.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip Implements IFields.Tabs
    Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.MainTab
    Public Property ProjectActionTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.ProjectActionTab
    Public Property ClientExtensionTypeTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.ClientExtensionTypeTab
    Public Property Project_RelatedTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.Project_RelatedTab
    Public Property Project_ChildTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.Project_ChildTab
    Public Property ProjectQualityTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.ProjectQualityTab
    Public Property LegacyProjectTab As RalnoRo.WinForms.Layout.Tabs.Tab Implements IFields.LegacyProjectTab

    Public Property MainSaveButton As Buttons.Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Buttons.Button Implements IFields.MainCancelButton
    Public Property ProjectActionSaveButton As Buttons.Button Implements IFields.ProjectActionSaveButton
    ''' <summary>
    ''' Unlike the other buttons, this one is not part of IFields, so code that holds the screen
    ''' only through IFields cannot reach it.
    ''' </summary>
    Public Property ProjectActionCancelButton As Buttons.Button
    Public Property EditProjectButton As Buttons.Button Implements IFields.EditProjectButton
    Public Property AddProjectActionButton As Buttons.Button Implements IFields.AddProjectActionButton
    Public Property AddTimesheetButton As Buttons.Button Implements IFields.AddTimesheetButton
    Public Property AddProjectButton As Buttons.Button Implements IFields.AddProjectButton
    Public Property ViewTaxReturnButton As Buttons.Button Implements IFields.ViewTaxReturnButton
    Public Property EditLegacyProjectButton As Buttons.Button Implements IFields.EditLegacyProjectButton
    Public Property DeleteProjectButton As Buttons.Button Implements IFields.DeleteProjectButton
    Public Property Main_EditParentProjectButton As Buttons.Button Implements IFields.Main_EditParentProjectButton
    Public Property Main_EditClientButton As Buttons.Button Implements IFields.Main_EditClientButton
    Public Property ClientExtensionType_AddClientExtensionTypeButton As Buttons.Button Implements IFields.ClientExtensionType_AddClientExtensionTypeButton

    Public Property AssignedToTeamRoleID As Integer? Implements IFields.AssignedToTeamRoleID
    Public Property ClientID As Integer? Implements IFields.ClientID
    Public Property CompositeTaxYearTo As Integer? Implements IFields.CompositeTaxYearTo
    ''' <summary>
    ''' These Boolean? flags are tri-state. In an If test Nothing acts like False, and Not Nothing
    ''' is still Nothing, so both "If flag" and "If Not flag" skip an unset flag. Test HasValue or
    ''' compare with True when the difference matters.
    ''' </summary>
    Public Property HasChildProject As Boolean? Implements IFields.HasChildProject
    Public Property HasLegacyProject As Boolean? Implements IFields.HasLegacyProject
    Public Property HasParentProject As Boolean? Implements IFields.HasParentProject
    Public Property HasRelatedLegacyProject As Boolean? Implements IFields.HasRelatedLegacyProject
    Public Property HasRelatedProject As Boolean? Implements IFields.HasRelatedProject
    Public Property HasTaxReturn As Boolean? Implements IFields.HasTaxReturn
    Public Property InHouseKPITrafficLightID As Integer? Implements IFields.InHouseKPITrafficLightID
    ''' <summary>
    ''' IsComplete and IsNotComplete are set separately. Nothing here keeps them opposite, and both
    ''' may be Nothing.
    ''' </summary>
    Public Property IsComplete As Boolean? Implements IFields.IsComplete
    Public Property IsNotComplete As Boolean? Implements IFields.IsNotComplete
    Public Property LegacyProjectID As Integer? Implements IFields.LegacyProjectID
    Public Property ParentProjectID As Integer? Implements IFields.ParentProjectID
    Public Property ProjectAndAffliationFullName As String Implements IFields.ProjectAndAffliationFullName
    Public Property ProjectID As Integer? Implements IFields.ProjectID
    Public Property ProjectTypeID As Integer? Implements IFields.ProjectTypeID
    Public Property RoleKPITrafficLightID As Integer? Implements IFields.RoleKPITrafficLightID

  End Class

End Namespace
