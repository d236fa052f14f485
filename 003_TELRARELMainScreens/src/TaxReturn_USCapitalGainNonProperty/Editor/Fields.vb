Option Strict On
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports System.Drawing
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security


Namespace TaxReturn_USCapitalGainNonProperty.Editor

  ''' <summary>
  ''' Holds the screen's controls and the record values that DataBinder fills. It is created first
  ''' in Initialise.
  ''' </summary>
  Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once from the constructor argument; being ReadOnly, it cannot be reassigned after
    ''' construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor creates the title and subtitle labels but never assigns this one, so it
    ''' stays Nothing until other code sets it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' This is the only Nullable ID that starts with a value; ClientID and TaxReturnID start as
    ''' Nothing.
    ''' </summary>
    Public Property AppScreenID As Nullable(Of Integer) = 4858
    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property ClientID As Nullable(Of Integer) = Nothing
    ''' <summary>
    ''' These stay Nothing until the first RefreshControls sets them.
    ''' </summary>
    Public Property IsNotValidNationality As Nullable(Of Boolean) = Nothing
    Public Property TaxReturnID As Nullable(Of Integer) = Nothing
    Public Property TaxReturnStatusID_IsFinal As Nullable(Of Boolean) = Nothing
    Public Property USCapitalGainNonPropertyYNAnswerIDComboBox_Label As Label
    Public Property USCapitalGainNonPropertyYNAnswerIDComboBox As ComboBox


    Public Sub New(configuration As Configuration)

      _cfg = configuration

      HeaderPanelTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "US Capital Gains (Non-Property)"}
      ' The subtitle gets a font and colour here but no Caption, so its text must be supplied
      ' after construction.
      HeaderPanelSubTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      ' IsCancelButtonActive tests this Name.
      MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close"}
      ' Both buttons share a height of 29 and opt out of the default tab stop, so the two are kept
      ' alike.
      MainCancelButton.Height = 29
      MainCancelButton.DefaultTabStop = False

      ' Only the save button is flagged IsDataAction, and unlike the cancel button and combo box
      ' it is given no Name.
      MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save"}
      MainSaveButton.Height = 29
      MainSaveButton.DefaultTabStop = False
      ' The save button, combo box and label use "TDO Submissions", the same group checked for the
      ' whole screen in Initialise.
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The control's Name matches its property name.
      USCapitalGainNonPropertyYNAnswerIDComboBox = New ComboBox() With {.Name = "USCapitalGainNonPropertyYNAnswerIDComboBox"}
      USCapitalGainNonPropertyYNAnswerIDComboBox.Height = 23
      USCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Only the combo box sets DesignPermissionType to Hide; its label shares the security group
      ' but keeps its default permission type.
      USCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
      ' The label is built after the combo box and paired with it only by the "_Label" suffix on
      ' the property name.
      USCapitalGainNonPropertyYNAnswerIDComboBox_Label = New Label() With {.Caption = "US Capital Gains (Non-Property)?:"}
      USCapitalGainNonPropertyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

  End Class
End Namespace
