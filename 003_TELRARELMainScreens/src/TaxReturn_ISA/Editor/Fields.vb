' Holds every control and identifying value that the ISA tax-return editor works with, plus the
' configuration passed in at construction. The constructor builds the header labels, the Save and
' Close buttons and three captioned input controls, and ties each to the same security group. The
' input controls also get read-write design permission, while their captions only get the group.
' The plain and nullable properties hold the screen number, client, tax return and version state
' for other code to read and set.
Option Strict On
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxReturn_ISA.Editor

Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Assigned once in the constructor; ReadOnly keeps it from being replaced afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "HEADER PANEL"

    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never creates this label, so it stays Nothing until it is assigned.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' This fixed screen number is the only identifier with a non-Nothing default; the other
    ''' nullable values start as Nothing, meaning not yet known.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4843

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property ClientID As Integer? = Nothing

    Public Property IsNotValidNationality As Boolean? = Nothing

    Public Property TaxReturnID As Integer? = Nothing
    ''' <summary>
    ''' A three-state flag: Nothing means the status hasn't been set yet, which differs from False.
    ''' </summary>
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing

    Public Property ISANotesTextBox_Label As Label
    Public Property ISANotesTextBox As NonMaskedTextBox

    Public Property ISATypeIDComboBox_Label As Label
    Public Property ISATypeIDComboBox As ComboBox

    Public Property ISAYNAnswerIDComboBox_Label As Label
    Public Property ISAYNAnswerIDComboBox As ComboBox

    Public Sub New(configuration As Configuration)

        Me._cfg = configuration

        Me.HeaderPanelTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F), .ForeColor = System.Drawing.Color.White, .Caption = "ISA"}
        ' The subtitle gets no caption here, so it shows nothing until one is assigned.
        Me.HeaderPanelSubTitleLabel = New Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F), .ForeColor = System.Drawing.Color.Yellow}

        ' Both buttons set DefaultTabStop to False and share the 29 height. Only Save is given a
        ' security group.
        Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        ' Only Save is flagged as a data action, and it shares the security group used by the
        ' fields it saves.
        Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The notes box allows up to 250000 characters and multiple lines but starts at the same
        ' 23 height as the combo boxes.
        Me.ISANotesTextBox = New NonMaskedTextBox() With {.Name = "ISANotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
        Me.ISANotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Input controls get read-write design permission on top of the group; their caption
        ' labels only get the group.
        Me.ISANotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        Me.ISANotesTextBox_Label = New Label() With {.Caption = "ISA Notes:"}
        Me.ISANotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Me.ISATypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ISATypeIDComboBox", .Height = 23}
        Me.ISATypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.ISATypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        Me.ISATypeIDComboBox_Label = New Label() With {.Caption = "ISA Type:"}
        Me.ISATypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Me.ISAYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ISAYNAnswerIDComboBox", .Height = 23}
        Me.ISAYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.ISAYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        Me.ISAYNAnswerIDComboBox_Label = New Label() With {.Caption = "Individual Savings Account (ISA)?:"}
        Me.ISAYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class

End Namespace
