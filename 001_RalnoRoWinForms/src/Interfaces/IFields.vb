Namespace Interfaces
''' <summary>
''' A screen's Fields: the controls of the screen. The framework fills the header labels.
''' </summary>
Public Interface IFields
    Property HeaderPanelTitleLabel As Controls.Labels.Label
    Property HeaderPanelSubTitleLabel As Controls.Labels.Label
    Property HeaderPanelUserInfoLabel As Controls.Labels.Label
End Interface
End Namespace
