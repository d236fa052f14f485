Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace DBUser_Options.Editor

''' <summary>
''' Builds every header and screen control for the user options editor and exposes them through
''' IFields. Each control is tied to the Universal Full Access security group.
''' </summary>
Public Class Fields
    Implements IFields


    ''' <summary>
    ''' This holds the configuration that owns these controls.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' All controls are created here, so the Configuration must create Fields before BusinessLogic,
    ''' Controller and View read them.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header
        'HeaderPanelTitleLabel -------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "User Options"}
        'HeaderPanelSubTitleLabel ----------------------------------------------------------------------------------------
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'HeaderPanelUserInfoLabel ----------------------------------------------------------------------------------------
        '    Do Nothing, Handled By The Base Class


        'Screen
        'Buttons
        'MainCancelButton -----------------------------------------------------------------------------------------------
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        'MainSaveButton -------------------------------------------------------------------------------------------------
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' This group name must match the one Configuration.Initialise checks and the one
        ' ApplyInitialPermissions applies, so keep every copy identical when renaming it.
        With MainSaveButton.ControlPermissions
            .SecurityGroup = "Universal Full Access"
        End With

        'IsAutoCollapseFilterPanelCheckBox -------------------------------------------------------------------
        IsAutoCollapseFilterPanelCheckBox = New CheckBox With {.Name = "IsAutoCollapseFilterPanelCheckBox", .Height = 23}
        ' BusinessLogic copies this box's value into WFSV.IsAutoCollapseFilterPanel on save, and
        ' ShowScreen loads it from there.
        With IsAutoCollapseFilterPanelCheckBox.ControlPermissions
            .SecurityGroup = "Universal Full Access"
        End With
        'IsAutoCollapseFilterPanelCheckBox_Label -------------------------------------------------------------
        IsAutoCollapseFilterPanelCheckBox_Label = New Label With {.Caption = "Auto-collapse filter panel?:"}
        ' Each label has the same group as its box, so the pair gets the same permission.
        With IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions
            .SecurityGroup = "Universal Full Access"
        End With

        'HasChangeLogCheckBox --------------------------------------------------------------------------------
        HasChangeLogCheckBox = New CheckBox With {.Name = "HasChangeLogCheckBox", .Height = 23}
        ' This box is loaded from the HASCHANGELOG field of the user's row and saved through
        ' DBUser_Options; GetValueOrDefault turns an unset value into False.
        With HasChangeLogCheckBox.ControlPermissions
            .SecurityGroup = "Universal Full Access"
        End With
        'HasChangeLogCheckBox_Label --------------------------------------------------------------------------
        HasChangeLogCheckBox_Label = New Label With {.Caption = "Keep change log?:"}
        With HasChangeLogCheckBox_Label.ControlPermissions
            .SecurityGroup = "Universal Full Access"
        End With

    End Sub

#Region " Header "

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' This property is never assigned in this class, so it stays Nothing here.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' Controller attaches the Save handler to this button, and ShowScreen makes its ButtonControl
    ''' the dialog's AcceptButton.
    ''' </summary>
    Public Property MainSaveButton As Button
    ''' <summary>
    ''' This button closes the dialog with a Cancel result and has no security group.
    ''' </summary>
    Public Property MainCancelButton As Button

#Region " Screen "

    Public Property HasChangeLogCheckBox_Label As Label
    Public Property HasChangeLogCheckBox As CheckBox
    Public Property IsAutoCollapseFilterPanelCheckBox_Label As Label
    ''' <summary>
    ''' On save, this value is written only to this session's WFSV values and not to the user's row.
    ''' </summary>
    Public Property IsAutoCollapseFilterPanelCheckBox As CheckBox
#End Region

End Class

End Namespace
