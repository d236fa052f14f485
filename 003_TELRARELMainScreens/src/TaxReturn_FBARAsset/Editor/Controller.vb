' Connects the editor's two buttons and four yes/no combo boxes to their BusinessLogic handlers,
' once, when the Controller is constructed.
Namespace TaxReturn_FBARAsset.Editor
   Public Class Controller
      ''' <summary>
      ''' Reads config.Fields and config.BusinessLogic, so both must already exist; no handler is
      ''' removed here.
      ''' </summary>
      Public Sub New(config As Configuration)
         With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.FBARAssetYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FBARAssetYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.FBARFiledYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FBARFiledYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.FBARFilingReqYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FBARFilingReqYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.ForeignAccountYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ForeignAccountYNAnswerIDComboBox_SelectedValueChanged
         End With
      End Sub


   End Class

End Namespace
