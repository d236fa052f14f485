' Holds the editor's controls and the record values that DataBinder reads and writes: header
' labels, save and close buttons, a notes text box, a yes/no combo box, and ClientID, TaxReturnID,
' VersionNo and two flags taken from the cached row. The constructor builds each control with its
' caption and size, and it puts the save button, both inputs and their labels in the "TDO
' Submissions" security group. DataBinder.RefreshControls resets the plain values on first load
' and then fills them from SCREENDATA. Main_Save writes the returned ID back into TaxReturnID.
Imports CS = RalnoRo
Imports TELRAREL.Common

Namespace TaxReturn_NonUSPrivatePension.Editor

  Public Class Fields

    Implements CS.WinForms.Interfaces.IFields

#Region "Properties"

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As CS.WinForms.Controls.Labels.Label Implements CS.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CS.WinForms.Controls.Labels.Label Implements CS.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CS.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' RefreshControls never resets this, so it keeps its default for the life of the object.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4847
    Public Property MainSaveButton As CS.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CS.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These are nullable, and Nothing means not loaded. RefreshControls sets the two Boolean flags
    ''' to False on first load and fills all of them from the cached row only when TaxReturnID has a
    ''' value.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    ''' <summary>
    ''' Nothing puts the screen in add mode, because LoadScreenData then clears
    ''' SCREENDATA.CacheItem. A successful Main_Save stores result.ReturnValue here, so the next
    ''' refresh loads the saved record in edit mode.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing

    Public Property NonUSPrivatePensionNotesTextBox_Label As CS.WinForms.Controls.Labels.Label
    Public Property NonUSPrivatePensionNotesTextBox As CS.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property NonUSPrivatePensionYNAnswerIDComboBox_Label As CS.WinForms.Controls.Labels.Label
    Public Property NonUSPrivatePensionYNAnswerIDComboBox As CS.WinForms.Controls.ComboBoxes.ComboBox

#End Region

#Region "Constructors"

    Public Sub New(configuration As Configuration)

      _cfg = configuration

      Me.HeaderPanelTitleLabel = New CS.WinForms.Controls.Labels.Label With {
          .Font = CS.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White,
          .Caption = "Non-US Private Pension"
      }

    Me.HeaderPanelSubTitleLabel = New CS.WinForms.Controls.Labels.Label With {
        .Font = CS.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
        }

    ' The Name "CancelButton" differs from the property name. Controller wires this button's Click
    ' to BusinessLogic.CancelButton_Click.
    Me.MainCancelButton = New CS.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

    Me.MainSaveButton = New CS.WinForms.Controls.Buttons.Button With {
      .IsDataAction = True,
      .Caption = "&Save",
      .Height = 29,
      .DefaultTabStop = False
      }
    ' Only the save button gets a security group. The close button gets none.
    Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' MaxLength caps the notes at 250,000 characters. The text goes to the Save call as .Value.
    Me.NonUSPrivatePensionNotesTextBox = New CS.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "NonUSPrivatePensionNotesTextBox",
            .MaxLength = 250000,
            .IsMultiLine = True,
            .Height = 23
        }
    Me.NonUSPrivatePensionNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Both input controls take this permission type, while their labels only get the security
    ' group.
    Me.NonUSPrivatePensionNotesTextBox.ControlPermissions.DesignPermissionType = CS.WinForms.Security.PermissionType.DisabledChangeBorderState
    Me.NonUSPrivatePensionNotesTextBox_Label = New CS.WinForms.Controls.Labels.Label With {
            .Caption = "Non-US Private Pension Notes:"
        }
    Me.NonUSPrivatePensionNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' No items are set here. RefreshControls fills the list from the YNAnswer cache item, with
    ' YNANSWERID as the values and YNANSWERNAME as the text.
    Me.NonUSPrivatePensionYNAnswerIDComboBox = New CS.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "NonUSPrivatePensionYNAnswerIDComboBox",
            .Height = 23
        }
    Me.NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.NonUSPrivatePensionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = CS.WinForms.Security.PermissionType.DisabledChangeBorderState
    Me.NonUSPrivatePensionYNAnswerIDComboBox_Label = New CS.WinForms.Controls.Labels.Label With {
            .Caption = "Non-US Private Retirement/Pension?:"
        }
    Me.NonUSPrivatePensionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

  End Sub

#End Region


End Class

End Namespace
