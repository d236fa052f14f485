Namespace Config.Editor
  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Reads Fields and BusinessLogic from config as it runs, so both must already be set. If
    ''' either is Nothing, the exception is caught by Initialise and reported through
    ''' SetAbortAndClose.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        ' Each handler listens to its control's own change event: ValueChanged for the date
        ' picker, ToggleStateChanged for the check box and TextChanged for the text boxes. Values
        ' that DataBinder.RefreshControls writes into these controls are set while
        ' WFSV.IsSuppressEvents is True.
        AddHandler .Fields.CurrentDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.CurrentDateTimeDateTimePicker_ValueChanged
        AddHandler .Fields.EngagementLetterCCEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EngagementLetterCCEmailAddressTextBox_TextChanged
        AddHandler .Fields.ETOTaxReturnNotificationEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.ETOTaxReturnNotificationEmailAddressTextBox_TextChanged
        AddHandler .Fields.EUSTTaxReturnNotificationEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EUSTTaxReturnNotificationEmailAddressTextBox_TextChanged
        AddHandler .Fields.FFTaxReturnNotificationEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.FFTaxReturnNotificationEmailAddressTextBox_TextChanged
        AddHandler .Fields.IsWebsiteOfflineCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWebsiteOfflineCheckBox_ToggleStateChanged
        AddHandler .Fields.TestEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.TestEmailAddressTextBox_TextChanged
        AddHandler .Fields.TrainingTaxReturnNotificationEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.TrainingTaxReturnNotificationEmailAddressTextBox_TextChanged
      End With
    End Sub
  End Class
End Namespace
