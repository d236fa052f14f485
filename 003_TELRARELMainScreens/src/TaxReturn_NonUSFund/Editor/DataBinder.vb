' Loads one tax return's non-US fund record into the editor controls and saves the edited values
' back. RefreshControls drives loading: it resets fields on first use, calls LoadScreenData to
' fill the shared SCREENDATA cache, then copies cached values into Fields. Main_PreSave runs
' before Main_Save, and Main_Save writes the combo answer and notes through the data layer.
' IsDirty tracks whether control values differ from what was last loaded or saved.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_NonUSFund.Editor
  Public Class DataBinder

    ''' <summary>
    ''' Shared configuration that gives access to Fields, spawn parameters and the initialisation
    ''' and abort flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after every successful load or save; nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean

    Public Sub New(configuration As Configuration)
      IsDirty = False
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Fetches the record for the current TaxReturnID into SCREENDATA.CacheItem, or clears the
    ''' cache item when there is no ID.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxReturnID IsNot Nothing Then
          Dim myCacheItem = RENNONOR.DataLayer.TaxReturn_NonUSFund.Get(.TaxReturnID, Nothing)
          ' A failed fetch throws with the second flag False; a fetch that succeeds but does not
          ' return exactly one row throws with it True.
          If Not myCacheItem.Success Then
            Throw New ScreenDataException(myCacheItem, False, False)
          ElseIf Not myCacheItem.IsSingleRow Then
            Throw New ScreenDataException(myCacheItem, True, False)
          End If
          SCREENDATA.CacheItem = myCacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields

        ' Control writes below happen with the suppression flag set, and both exit paths clear it.
        WFSV.IsSuppressEvents = True
        ' The reset block runs only before initialisation, so on later refreshes the current
        ' TaxReturnID is kept rather than replaced by the spawn parameter.
        If Not _cfg.IsInitialised Then
          'Only try to initialise controls here, which we don't want to reset on callback
          .ClientID = Nothing
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .VersionNo = Nothing
          .NonUSFundNotesTextBox.Value = Nothing
          .NonUSFundYNAnswerIDComboBox.SelectedValue = Nothing
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If

        LoadScreenData()

        ' When an abort was requested, no control is filled and the dirty flag is left unchanged.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        ' Each record value is read only when an ID exists, because CacheItem is Nothing
        ' otherwise.
        If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSFund.Fields.CLIENTID, True)
        If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSFund.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSFund.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSFund.Fields.VERSIONNO, True)
        If .TaxReturnID IsNot Nothing Then .NonUSFundNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSFund.Fields.NONUSFUNDNOTES, True)
        ' The yes/no answer list is fetched on every refresh, even with no tax return loaded, and
        ' a failed fetch throws.
        SCREENDATA.NonUSFundYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.NonUSFundYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.NonUSFundYNAnswerIDComboBox_CACHEITEM, False, False)
        ' The combo is filled with ID/name pairs before the stored answer is selected on the next
        ' line, so the selection is made against loaded items.
        .NonUSFundYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSFundYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID IsNot Nothing Then .NonUSFundYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSFund.Fields.NONUSFUNDYNANSWERID, True)

        WFSV.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Empty; no initial values are applied.
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Collects validation messages; any message is shown joined by line breaks and makes the
    ''' method return False, which stops the save.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim failReasons As New List(Of String)

        If failReasons.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, failReasons), False)
        Return failReasons.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' A Nothing TaxReturnID is passed through unchanged, and the returned value is stored as
        ' the ID on success.
        Dim myResult = RENNONOR.DataLayer.TaxReturn_NonUSFund.Save(.TaxReturnID, .NonUSFundYNAnswerIDComboBox.SelectedValue, .NonUSFundNotesTextBox.Value, Nothing, Nothing)
        If myResult.Success Then
          .TaxReturnID = myResult.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged; validation failures are just shown to the
          ' user.
          If myResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(myResult)
          End If
          MessageBoxHelper.ShowOK(myResult.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Copied whether or not the save succeeded, so the configuration reflects the latest
        ' attempt.
        _cfg.HasRowVersionValidation = myResult.HasRowVersionValidation
        Return myResult.Success
      End With
    End Function

  End Class
End Namespace
