' Builds and holds the controls of a one-question editor screen: header title and subtitle labels,
' Close and Save buttons, and a combo box and a text box, each paired with a caption label. The
' constructor creates every control once and sets its styling, captions and sizes, and View later
' reads these properties from the configuration's Fields to place them. Save, both inputs and both
' caption labels are put in the same security group, and only the two inputs are marked Required.
' The nullable IDs and flags start as Nothing, meaning no value has been given yet.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Factories
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Layout
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports TELRAREL.Common.DAL.StoredProcedures
Namespace TaxReturn_FATCAAsset.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Editor.Configuration


    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The screen ID is preset to 4879 rather than left Nothing like the other nullable properties.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4879

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    'Client ID
    Public Property ClientID As Integer? = Nothing

    Public Property IsNotValidNationality As Boolean? = Nothing

    Public Property TaxReturnID As Integer? = Nothing

    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    Public Property FATCAAssetYNAnswerIDComboBox_Label As Label

    Public Property FATCAAssetYNAnswerIDComboBox As ComboBox

    Public Property FBARAssetCountryTextTextBox_Label As Label

    Public Property FBARAssetCountryTextTextBox As NonMaskedTextBox

    ''' <summary>
    ''' Each control is created in a With block before its ControlPermissions are set on the
    ''' following lines.
    ''' </summary>
    Public Sub New(ByVal configuration As Editor.Configuration)
        _cfg = configuration


        Me.HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Specified Foreign Financial Assets"
            }
        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
            }
        Me.MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
            }
        ' Only Save is flagged as a data action, and neither button takes a default tab stop.
        Me.MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
            }

        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"


        Me.FATCAAssetYNAnswerIDComboBox = New ComboBox With {
            .Name = "FATCAAssetYNAnswerIDComboBox",
            .Height = 23
            }
        Me.FATCAAssetYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The permission type is set on the inputs but not on their labels, which only get the
        ' security group.
        Me.FATCAAssetYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
        Me.FATCAAssetYNAnswerIDComboBox_Label = New Label With {.Caption = "Specified Foreign Financial Assets Above 8938 Threshold?:"}
        Me.FATCAAssetYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' MaxLength caps the entered text at 76 characters.
        Me.FBARAssetCountryTextTextBox = New NonMaskedTextBox With {
            .Name = "FBARAssetCountryTextTextBox",
            .MaxLength = 76,
            .Height = 23
            }
        Me.FBARAssetCountryTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FBARAssetCountryTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
        Me.FBARAssetCountryTextTextBox_Label = New Label With {.Caption = "Foreign Financial Account Countries:"}
        Me.FBARAssetCountryTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


    End Sub

End Class
End Namespace
