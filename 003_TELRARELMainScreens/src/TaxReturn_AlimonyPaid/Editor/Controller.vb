' Connects the editor's button, grid and combo-box events to BusinessLogic handlers; it keeps no
' state and does all its work in the constructor.
Option Explicit On
Option Infer On
Option Strict On
Imports TELRAREL.Common.Structures

Namespace TaxReturn_AlimonyPaid.Editor
Public Class Controller

#Region " CONSTRUCTOR "

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built; each Controller adds its
    ''' handlers again, so two instances for one config would run every handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config

            ' Button events
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_AddTaxAlimony_PaidButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXALIMONY_PAIDBUTTON_Click

            ' Grid events
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' Selection Indexes
            AddHandler .Fields.AlimonyPaidYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AlimonyPaidYNAnswerIDComboBox_SelectedValueChanged

        End With

    End Sub

#End Region

End Class
End Namespace
