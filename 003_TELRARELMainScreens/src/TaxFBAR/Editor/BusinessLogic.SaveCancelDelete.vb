Namespace TaxFBAR.Editor
  Partial Public Class BusinessLogic

#Region "Main Modular Methods"
  ''' <summary>
  '''  Main Save Button shared handler for all OptionsBox 
  ''' </summary>
  Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim _saveSuccess As Boolean = True
    Dim _closeOnSave As Boolean = True  'Override logic must be added if logic is to be false
    Dim _calcTotals As Boolean = False
    Dim fields = _cfg.Fields

    With fields
      ' Without full access on the save button the click does nothing: no pre-save, no save, no
      ' message.
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.FullAccess Then

        If _cfg.DataBinder.Main_PreSave() Then

          _saveSuccess = _cfg.DataBinder.Main_Save()

          If _saveSuccess Then
            _calcTotals = True
          End If

          If _saveSuccess And _closeOnSave Then
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = DialogResult.OK
            Else
              If Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                ' The record ID held in Fields goes into the spawn parameters, so the refresh
                ' reloads the saved record.
                _cfg.SpawnParameters.TaxFBARID = .TaxFBARID
                _cfg.Refresh()
              End If
            End If
          End If

          'Calc Totals
          If _calcTotals Then
            ' Runs after any save that succeeds, whether the screen closes, reloads or resets.
            ' CalcTotals reports its own failure and its result is not checked, so the saved
            ' record stands.
            _cfg.BusinessLogic.CalcTotals()
          End If

          'Reset Screen
          If _saveSuccess And _closeOnSave AndAlso _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

      End If
    End With
  End Sub

  ''' <summary>
  '''  Cancel Button shared handler for all OptionsBox 
  ''' </summary>
  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim fields = _cfg.Fields

    With fields
    End With
    _cfg.DialogForm.DialogResult = DialogResult.Cancel
    _cfg.DialogForm.Close()
  End Sub

  ''' <summary>
  '''  Delete Button shared handler for all OptionsBox 
  ''' </summary>
  Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim fields = _cfg.Fields

    With fields
      Dim _result As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
      If _result = Windows.Forms.DialogResult.Yes Then
        ' If the delete fails, DialogResult stays unset and the dialog stays open.
        If _cfg.DataBinder.Delete() Then
          'Success Code Change if needed
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End If
    End With
  End Sub

#End Region

#Region "Custom Methods"

#End Region

#Region "Partial Functions"
  ''' <summary>
  ''' Recalculates totals in related tables
  ''' </summary>
  Friend Function CalcTotals() As Boolean
    Dim fields = _cfg.Fields
    Dim _success As Boolean = True
    With fields
      Dim procResult = RENNONOR.DataLayer.TaxFBAR_CalcTotals.Execute(.TaxFBARID, Nothing, Nothing)
      If Not procResult.Success Then
        _success = False
        ' Validation failures are only shown to the user; other failures are also logged.
        If procResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(procResult)
        End If
        'Display error message
        MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
      End If
    End With
    Return _success
  End Function
#End Region

End Class
End Namespace
