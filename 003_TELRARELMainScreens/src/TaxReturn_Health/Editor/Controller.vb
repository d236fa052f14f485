#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports Statements "

Imports RalnoRo.WinForms

#End Region

Namespace TaxReturn_Health.Editor

  Public Class Controller

    ''' <summary>
    ''' Wire up the controller to the objects we want to monitor.
    ''' </summary>
    ''' <param name="config">The global Configuration object.</param>
    ''' <remarks>This MUST be called once on initialisation time only.</remarks>
    Public Sub New(config As Configuration)

      With config.Fields

        AddHandler .MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
        AddHandler .MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
        AddHandler .HealthYNAnswerIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.HealthYNAnswerIDComboBox_SelectedValueChanged

      End With

    End Sub

  End Class

End Namespace
