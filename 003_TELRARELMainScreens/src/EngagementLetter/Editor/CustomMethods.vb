' Supplies the engagement letter editor's pre-save check. Main_PreSave loads the client prices
' tied to the letter. When any exist and the selected currency differs from the stored previous
' one, it asks the user to confirm. It returns an error, cancel or success result.
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Constants.Silos
Imports TELRAREL.Common.Structures

Namespace EngagementLetter.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    'Main_PreSave
    '------------
    Friend Function Main_PreSave(sender As Object, e As EventArgs) As TELRAREL.Common.Structures.ICustomMethodResult
        Dim F = _cfg.Fields

        'check if currency has changed and there are associated client Prices. If there are, inform the user that related Px will be deleted
        Dim ClientPrice = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.Get(EngagementLetterID:=F.EngagementLetterID)

        ' A failed lookup returns its error before any prompt is shown.
        If Not ClientPrice.Success Then Return New CustomMethodError(ClientPrice)
        If ClientPrice.IsEmpty = False Then
            Dim Prev_CurrencyID = F.PrevCurrencyID
            Dim New_CurrencyID = F.CurrencyIDComboBox.SelectedValue
            ' AndAlso skips the prompt when the currency is unchanged. Only a No answer cancels,
            ' and Yes falls through to success.
            If Prev_CurrencyID <> New_CurrencyID AndAlso MessageBoxHelper.ShowYesNo("Are you sure you want to change the Currency? Prices on related Client Service Fees will be removed", False) = MsgBoxResult.No Then Return New CustomMethodCancel()
        End If

        Return New CustomMethodSuccess()
    End Function
End Class
End Namespace
