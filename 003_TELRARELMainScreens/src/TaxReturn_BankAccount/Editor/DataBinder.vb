' Moves a tax return's bank account data between the data layer and the editor's fields.
' RefreshControls resets the fields on first load and takes TaxReturnID from the spawn parameters.
' It then loads the row through LoadScreenData and fills the values and both combo lists while
' events are suppressed. Main_PreSave and Main_Save run at save time, and IsDirty is cleared after
' a load and after a successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_BankAccount.Editor
Public Class DataBinder

  Private ReadOnly _cfg As Configuration
  Public Sub New(ByVal configuration As Configuration)
    _IsDirty = False
    _cfg = configuration
    IsDirty = False
  End Sub

  Public Property IsDirty As Boolean

  ''' <summary>
  ''' Throws a ScreenDataException when the fetch fails or does not return exactly one row. With no
  ''' TaxReturnID the cached row is cleared, and nothing is read from it afterwards.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields
      If .TaxReturnID IsNot Nothing Then
        Dim cacheItem = RENNONOR.DataLayer.TaxReturn_BankAccount.Get(.TaxReturnID)
        If cacheItem.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem)
        If cacheItem.IsSingleRow = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, True)
        SCREENDATA.CacheItem = cacheItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True

      ' Fields are cleared only on the first load, and TaxReturnID is taken from the spawn
      ' parameters last, so the load below uses the spawned record.
      If _cfg.IsInitialised = False Then
        .ClientID = Nothing
        .IsNotValidNationality = False
        .TaxReturnID = Nothing
        .TaxReturnStatusID_IsFinal = False
        .USBankAccountNoTextBox.Value = Nothing
        .USBankAccountTypeIDComboBox.SelectedValue = Nothing
        .USBankRoutingNoTextBox.Value = Nothing
        .USBankYNANswerIDComboBox.SelectedValue = Nothing
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If

      LoadScreenData()
      ' This early exit must turn events back on itself, because it skips the reset at the end.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' Every read from CacheItem is guarded by TaxReturnID, because CacheItem is Nothing when
      ' there is no TaxReturnID.
      If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.CLIENTID, True)
      If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.ISNOTVALIDNATIONALITY, True)
      If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.TAXRETURNSTATUSID_ISFINAL, True)
      If .TaxReturnID IsNot Nothing Then .USBankAccountNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTNO, True)

      ' The list is fetched and bound before SelectedValue is assigned, so the stored type ID is
      ' matched against loaded items.
      SCREENDATA.USBankAccountTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.BankAccountType.Get()
      If SCREENDATA.USBankAccountTypeIDComboBox_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USBankAccountTypeIDComboBox_CACHEITEM)
      .USBankAccountTypeIDComboBox.Initialize(SCREENDATA.USBankAccountTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.BankAccountType.Fields.BANKACCOUNTTYPEID, TELRAREL.Common.DAL.Silos.BankAccountType.Fields.BANKACCOUNTTYPENAME)
      If .TaxReturnID IsNot Nothing Then .USBankAccountTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKACCOUNTTYPEID, True)
      If .TaxReturnID IsNot Nothing Then .USBankRoutingNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKROUTINGNO, True)

      SCREENDATA.USBankYNANswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
      If SCREENDATA.USBankYNANswerIDComboBox_CACHEITEM.Success = False Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USBankYNANswerIDComboBox_CACHEITEM)
      .USBankYNANswerIDComboBox.Initialize(SCREENDATA.USBankYNANswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
      If .TaxReturnID IsNot Nothing Then .USBankYNANswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.Fields.USBANKYNANSWERID, True)

      WFSV.IsSuppressEvents = False
      ' The values just loaded count as clean, so Refresh will not reload them unless something
      ' marks the binder dirty.
      IsDirty = False
    End With

  End Sub

  Public Sub SetControlInitialValues()

  End Sub

  ''' <summary>
  ''' Collects error messages, shows them joined by CRLF in a single box, and returns True only when
  ''' there are none.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    Dim sErrorMessage As New List(Of String)
    With _cfg.Fields

      'pre save checks

    End With

    If sErrorMessage.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, sErrorMessage))

    Return sErrorMessage.Count = 0
  End Function


  Public Function Main_Save() As Boolean
    With _cfg.Fields
      ' TaxReturnID and the four control values are passed straight to the data layer.
      Dim procResult = RENNONOR.DataLayer.TaxReturn_BankAccount.Save(TaxReturnID:=.TaxReturnID,
                                                                  USBankYNANswerID:=.USBankYNANswerIDComboBox.SelectedValue,
                                                                  USBankAccountNo:=.USBankAccountNoTextBox.Value,
                                                                  USBankRoutingNo:=.USBankRoutingNoTextBox.Value,
                                                                  USBankAccountTypeID:=.USBankAccountTypeIDComboBox.SelectedValue
                                                                 )
      If procResult.Success Then
        ' The returned ID replaces TaxReturnID, so later loads and saves use the saved record.
        .TaxReturnID = procResult.ReturnValue
        IsDirty = False
      Else
        ' Only failures flagged IsNotValidation are logged, but the user sees the error message in
        ' every failure case.
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
        MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
      End If

      ' Copied whether or not the save succeeded, so the screen always reflects the latest
      ' row-version result.
      _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

      Return procResult.Success
    End With

  End Function

End Class
End Namespace
