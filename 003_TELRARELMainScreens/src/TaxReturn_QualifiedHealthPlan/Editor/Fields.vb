Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_QualifiedHealthPlan.Editor

  ''' <summary>
  ''' Holds the screen's controls and its screen vars; the Save button and both answer combos share
  ''' the "TDO Submissions" security group.
  ''' </summary>
  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    ' header info
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor creates the title and subtitle labels but leaves this one Nothing.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable, but it starts with a fixed screen ID rather than Nothing, unlike the screen vars
    ''' below.
    ''' </summary>
    Public Property AppScreenID As Integer? = 6133

    ' buttons
    Public Property MainSaveButton As Button
    ''' <summary>
    ''' Both buttons are created in the constructor, so neither is Nothing once a Fields instance
    ''' exists.
    ''' </summary>
    Public Property MainCancelButton As Button

    ' screen vars
    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' Nothing until the first RefreshControls sets it to False; it is read from the row only when
    ''' TaxReturnID has a value.
    ''' </summary>
    Public Property IsNotValidNationality As Boolean? = Nothing
    ''' <summary>
    ''' Nullable so that an unset ID stays distinguishable from any real ID value.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
    ''' <summary>
    ''' Three states: Nothing until assigned, then True or False.
    ''' </summary>
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    'controls
    Public Property QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_Label As Label
    ''' <summary>
    ''' Each combo pairs with the label named after it plus the _Label suffix.
    ''' </summary>
    Public Property QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox As ComboBox
    Public Property QualifiedHealthPlanYNAnswerIDComboBox_Label As Label
    Public Property QualifiedHealthPlanYNAnswerIDComboBox As ComboBox

    ''' <summary>
    ''' Builds every control eagerly; only the combos and the Cancel button get a Name, and among
    ''' the header labels only the title gets a caption.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

      HeaderPanelTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "US Qualified Health Plan"
      }
      ' The subtitle gets a font and colour but no caption, so its text stays empty until it is
      ' assigned after construction.
      HeaderPanelSubTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
      }
      ' Both buttons are 29 high and opt out of the default tab stop; only Save is marked as a
      ' data action.
      MainCancelButton = New Button With {
        .Name = "CancelButton",
        .Height = 29,
        .DefaultTabStop = False,
        .Caption = "&Close"}
      MainSaveButton = New Button With {
        .Height = 29,
        .DefaultTabStop = False,
        .IsDataAction = True,
        .Caption = "&Save"
      }
      ' Save gets the security group only; unlike the combos, no design permission type is set on
      ' it.
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox = New ComboBox With {
        .Name = "QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox",
        .Height = 23
      }
      QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Write is the design permission for both answer combos; their labels set only the security
      ' group.
      QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
      QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_Label = New Label With {
        .Caption = "Premium Tax Credit Advance Payment?:"
      }
      ' The label joins the same group as its combo, so both combos and both labels share one
      ' group.
      QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      QualifiedHealthPlanYNAnswerIDComboBox = New ComboBox With {
        .Name = "QualifiedHealthPlanYNAnswerIDComboBox",
        .Height = 23
      }
      QualifiedHealthPlanYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      QualifiedHealthPlanYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
      QualifiedHealthPlanYNAnswerIDComboBox_Label = New Label With {
        .Caption = "US Qualified Health Plan:"
      }
      QualifiedHealthPlanYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

  End Class

End Namespace
