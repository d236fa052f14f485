' Creates and holds the editor's controls and the key values that DataBinder reads and writes. The
' constructor builds the header labels, the save and close buttons, and the yes/no combo box with
' its label, setting their captions, fonts, heights and permission settings. The key and flag
' properties start as Nothing. DataBinder.RefreshControls fills them from the loaded record, and
' Main_Save updates TaxReturnID after a successful save. Implementing IFields exposes the header
' panel labels through that interface.
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.FileFolderPickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.PictureBoxes
Imports RalnoRo.WinForms.Controls.SplitContainers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ToolStrips
Imports RalnoRo.WinForms.Controls.Containers
Imports RalnoRo.WinForms.Controls.TelerikGridView

Namespace TaxReturn_EducationExpense.Editor

    Public Class Fields : Implements IFields

#Region " Fields Code "

        ''' <summary>
        ''' Stored when the instance is built; no other member shown here reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            'Header Panel controls
            Me.HeaderPanelTitleLabel = New Label With {.Font = Helpers.StyleHelper.GetFont(14, False, False),
                                                       .ForeColor = Color.White,
                                                       .Caption = "US Educational Expenses"}
            Me.HeaderPanelSubTitleLabel = New Label() With {.Font = Helpers.StyleHelper.GetFont(12, False, False),
                                                            .ForeColor = Color.Yellow}

            Me.MainCancelButton = New Button With {.Name = "CancelButton",
                                                   .Caption = "&Close",
                                                   .Height = 29,
                                                   .DefaultTabStop = False}
            Me.MainSaveButton = New Button With {.IsDataAction = True,
                                                 .Caption = "&Save",
                                                 .Height = 29,
                                                 .DefaultTabStop = False}
            ' The save button, the combo box and its label all use the same security group, so one
            ' group governs the screen's editable parts.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            '===============================================================================
            '  SCREEN CONTROLS 
            ' ==============================================================================
            Me.EducationExpenseYNAnswerIDComboBox = New ComboBox With {.Name = "EducationExpenseYNAnswerIDComboBox",
                                                                       .Height = 23}
            With Me.EducationExpenseYNAnswerIDComboBox
                .ControlPermissions.SecurityGroup = "TDO Submissions"
                ' Only the combo box gets a view-only design permission type; its label sets just
                ' the security group.
                .ControlPermissions.DesignPermissionType = Security.PermissionType.ViewOnly
            End With
            Me.EducationExpenseYNAnswerIDComboBox_Label = New Label With {.Caption = "Educational Expenses?:"}
            With Me.EducationExpenseYNAnswerIDComboBox_Label
                .ControlPermissions.SecurityGroup = "TDO Submissions"
            End With

        End Sub

#End Region

        'Header Panel Controls
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor does not create this label, so it is Nothing until something assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 4981
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Common primary key that is shared across different screens for the same intance of a form.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        ''' <summary>
        ''' Declared nullable, but RefreshControls sets it to False on first use and reads it from
        ''' the record as a plain Boolean.
        ''' </summary>
        Public Property IsNotValidNationality As Boolean? = Nothing

        ''' <summary>
        ''' Child primary key for the current screen.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' Handled the same way as IsNotValidNationality: False on first use, then read from the
        ''' record when a key exists.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing


        '===============================================================================
        '  SCREEN CONTROLS 
        ' ==============================================================================
        Public Property EducationExpenseYNAnswerIDComboBox_Label As Label
        ''' <summary>
        ''' Its SelectedValue is both loaded by RefreshControls and sent to the data layer by
        ''' Main_Save.
        ''' </summary>
        Public Property EducationExpenseYNAnswerIDComboBox As ComboBox
    End Class

End Namespace
