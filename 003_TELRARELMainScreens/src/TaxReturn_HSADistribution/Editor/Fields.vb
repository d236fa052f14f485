Option Explicit On
Option Infer Off
Option Strict On
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Labels


Namespace TaxReturn_HSADistribution.Editor


''' <summary>
''' Holds the screen's controls and state values, which DataBinder and Controller reach through the
''' Configuration.
''' </summary>
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' ReadOnly, so it is assigned only in the constructor and cannot be swapped later for a
  ''' different Configuration.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region "Screen Header Fields"

  ''' <summary>
  ''' The constructor creates the title and subtitle labels but never assigns this user info label,
  ''' so it stays Nothing until code outside this class sets it.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Properties/Fields"

  ''' <summary>
  ''' Starts with a preset screen number, but it is nullable and settable, so other code can replace
  ''' or clear it after construction.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4923

#End Region

#Region "Screen Selection Attributes"

#End Region

#Region "Top Level Forms and Fields"

  ''' <summary>
  ''' Both buttons are created in the constructor. Only the save button gets a security group and is
  ''' marked as a data action.
  ''' </summary>
  Public Property MainSaveButton As Button
  Public Property MainCancelButton As Button

#End Region

#Region "Global Fields"

  ''' <summary>
  ''' Nothing until the first load. RefreshControls resets it to False and then reads it from the
  ''' saved row when a return exists.
  ''' </summary>
  Public Property IsNotValidNationality As Boolean? = Nothing

#End Region

#Region "Dropdown Control Selection Values"

#End Region

#Region "Controls"

  ''' <summary>
  ''' Nothing means no saved return yet. DataBinder then skips the database read and all value
  ''' loads. A successful save sets it from the result.
  ''' </summary>
  Public Property TaxReturnID As Integer? = Nothing
  ''' <summary>
  ''' This flag has three states. Nothing means the status is not known yet, and nothing in this
  ''' class sets it.
  ''' </summary>
  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
  ''' <summary>
  ''' Each input control is paired with a label whose property name is the control's name plus
  ''' "_Label". The constructor gives each pair the same security group.
  ''' </summary>
  Public Property HSADistributionExpenseAmtTextBox_Label As Label
  Public Property HSADistributionExpenseAmtTextBox As MaskedNumericTextBox(Of Decimal)
  Public Property HSADistributionPriorYearExpenseAmtTextBox_Label As Label
  Public Property HSADistributionPriorYearExpenseAmtTextBox As MaskedNumericTextBox(Of Decimal)
  Public Property HSADistributionYNAnswerIDComboBox_Label As Label
  Public Property HSADistributionYNAnswerIDComboBox As ComboBox

#End Region

#Region "Initialisation"

  ''' <summary>
  ''' Builds every control and label except HeaderPanelUserInfoLabel. Every data control, its label
  ''' and the save button share the "TDO Submissions" security group, while the cancel button and
  ''' the header labels get none.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' The white, 14-point title is the only header label given fixed text here. The 12-point
    ' yellow subtitle starts with no caption.
    Me.HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Health Savings Account Distributions"
              }

    Me.HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
              }


    ' The cancel button is the only control here with no data-action flag and no security group.
    ' It also gets an explicit Name, which the save button does not.
    Me.MainCancelButton = New Button With {.Name = "CancelButton",
                                            .Height = 29,
                                            .Caption = "&Close",
                                            .DefaultTabStop = False}

    ' IsDataAction is set only on the save button, which separates saving from closing. Both
    ' buttons have DefaultTabStop off, so tabbing by default stays among the input controls.
    Me.MainSaveButton = New Button With {
                    .IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False}

    ' Putting the save button under the same group as the fields keeps saving tied to the
    ' permissions that govern editing.
    Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"


    ' Accepts 0 through 100,000,000,000 and shows two decimals. In an English culture, 1234.5
    ' displays as 1,234.50. Main_PreSave rejects values below MinValue.
    Me.HSADistributionExpenseAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
      .Name = "HSADistributionExpenseAmtTextBox",
      .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28,
      .FormatString = "n2",
      .Height = 23}

    Me.HSADistributionExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Marked Mandatory, which, together with the 0 minimum, differs from the Optional prior-year
    ' box below.
    Me.HSADistributionExpenseAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Mandatory
    Me.HSADistributionExpenseAmtTextBox_Label = New Label With {
      .Caption = "Expenses Paid in USD:"
      }

    Me.HSADistributionExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' No MinValue or MaxValue is set here, so the minimum check in Main_PreSave does not apply to
    ' this box.
    Me.HSADistributionPriorYearExpenseAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
      .Name = "HSADistributionPriorYearExpenseAmtTextBox",
      .FormatString = "n2",
      .Height = 23}

    Me.HSADistributionPriorYearExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Optional, unlike the two Mandatory controls, so this value may be left without input.
    Me.HSADistributionPriorYearExpenseAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Optional
    Me.HSADistributionPriorYearExpenseAmtTextBox_Label = New Label With {
      .Caption = "Expenses Paid Prior Year Value (USD):"
      }

    Me.HSADistributionPriorYearExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' The combo box is created with no items or data source set in this class. Only its name and
    ' height are fixed here.
    Me.HSADistributionYNAnswerIDComboBox = New ComboBox With {
      .Name = "HSADistributionYNAnswerIDComboBox",
      .Height = 23}

    Me.HSADistributionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Mandatory, like the current-year expense box, so the distribution answer is a required
    ' input.
    Me.HSADistributionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Mandatory
    Me.HSADistributionYNAnswerIDComboBox_Label = New Label With {
      .Caption = "Received Distribution from HSA?:"
      }

    ' This is the last label. It completes the label and control pairs that all sit under the one
    ' security group.
    Me.HSADistributionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

  End Sub

#End Region

End Class

End Namespace
