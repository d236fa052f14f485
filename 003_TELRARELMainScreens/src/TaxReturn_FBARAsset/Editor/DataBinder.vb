' Moves data between the data layer and the editor's fields. RefreshControls loads the tax return
' row named by the spawn parameters plus one yes/no answer list per combo box, and Main_Save
' writes the four selected answers back. Loaded rows live in the shared SCREENDATA cache, and
' IsDirty, which Configuration.Refresh reads to decide whether to reload, is cleared after each
' load or successful save. Data-layer load failures are raised as ScreenDataException for
' Configuration to turn into an abort.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace TaxReturn_FBARAsset.Editor
   Public Class DataBinder
      Private ReadOnly _cfg As Configuration
      Public Property IsDirty As Boolean = False

      Public Sub New(configuration As Configuration)
         _cfg = configuration
         IsDirty = False
      End Sub

      ''' <summary>
      ''' With no TaxReturnID the cache is cleared instead of queried; otherwise a failed call, or a
      ''' result that is not exactly one row, raises ScreenDataException, the second case passing
      ''' True.
      ''' </summary>
      Private Sub LoadScreenData()
         With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
               Dim cacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_FBARAsset.Get(.TaxReturnID)

               If cacheItem.Success = False Then Throw New ScreenDataException(cacheItem)
               If cacheItem.IsSingleRow = False Then Throw New ScreenDataException(cacheItem, True)
               SCREENDATA.CacheItem = cacheItem
            Else
               SCREENDATA.CacheItem = Nothing
            End If
         End With
      End Sub

      Public Sub RefreshControls()
         With _cfg.Fields
            Settings.WFSV.IsSuppressEvents = True
            ' On first load every field is blanked and TaxReturnID comes from the spawn
            ' parameters; later reloads keep the current TaxReturnID, so after a save that
            ' returned a new ID the screen reloads that record.
            If _cfg.IsInitialised = False Then
               .ClientID = Nothing
               .IsNotValidNationality = False
               .TaxReturnID = Nothing
               .TaxReturnStatusID_IsFinal = False
               .VersionNo = Nothing
               .FBARAssetYNAnswerIDComboBox.SelectedValue = Nothing
               .FBARFiledYNAnswerIDComboBox.SelectedValue = Nothing
               .FBARFilingReqYNAnswerIDComboBox.SelectedValue = Nothing
               .ForeignAccountYNAnswerIDComboBox.SelectedValue = Nothing
               .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()
            ' If an abort is already flagged, events are re-enabled and the remaining fields are
            ' left untouched.
            If _cfg.IsAbortAndClose Then
               Settings.WFSV.IsSuppressEvents = False
               Return
            End If

            ' Header values are read only when a record exists, because SCREENDATA.CacheItem is
            ' Nothing otherwise.
            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_FBARAsset.Fields.CLIENTID)
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_FBARAsset.Fields.ISNOTVALIDNATIONALITY)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_FBARAsset.Fields.TAXRETURNSTATUSID_ISFINAL)
            If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_FBARAsset.Fields.VERSIONNO)

            ' Each combo gets its own fetch of the yes/no list and is bound on its ID and name
            ' columns before the stored answer is selected; a failed list load raises
            ' ScreenDataException, and for a new record the combos stay unselected.
            SCREENDATA.FBARAssetYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
            If SCREENDATA.FBARAssetYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.FBARAssetYNAnswerIDComboBox_CACHEITEM)
            .FBARAssetYNAnswerIDComboBox.Initialize(SCREENDATA.FBARAssetYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .FBARAssetYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_FBARAsset.Fields.FBARASSETYNANSWERID)
            SCREENDATA.FBARFiledYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
            If SCREENDATA.FBARFiledYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.FBARFiledYNAnswerIDComboBox_CACHEITEM)
            .FBARFiledYNAnswerIDComboBox.Initialize(SCREENDATA.FBARFiledYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .FBARFiledYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_FBARAsset.Fields.FBARFILEDYNANSWERID)
            SCREENDATA.FBARFilingReqYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
            If SCREENDATA.FBARFilingReqYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.FBARFilingReqYNAnswerIDComboBox_CACHEITEM)
            .FBARFilingReqYNAnswerIDComboBox.Initialize(SCREENDATA.FBARFilingReqYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .FBARFilingReqYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_FBARAsset.Fields.FBARFILINGREQYNANSWERID)
            SCREENDATA.ForeignAccountYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
            If SCREENDATA.ForeignAccountYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.ForeignAccountYNAnswerIDComboBox_CACHEITEM)
            .ForeignAccountYNAnswerIDComboBox.Initialize(SCREENDATA.ForeignAccountYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .ForeignAccountYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_FBARAsset.Fields.FOREIGNACCOUNTYNANSWERID)
            ' Event suppression ends and IsDirty clears only after every value has been set.
            Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
         End With
      End Sub

      Public Sub SetControlInitialValues()
      End Sub

#Region "PreSave"

      ''' <summary>
      ''' Collects validation messages, shows them joined by line breaks and returns False if any
      ''' exist; with none it returns True.
      ''' </summary>
      Public Function Main_PreSave() As Boolean
         With _cfg.Fields
            Dim errorMessageList As New List(Of String)
            If errorMessageList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessageList))
            Return errorMessageList.Count = 0
         End With
      End Function

#End Region

#Region "Save"

      ''' <summary>
      ''' On success the returned value becomes TaxReturnID and IsDirty clears; on failure the user
      ''' sees the error message, logged first unless it is a validation error.
      ''' HasRowVersionValidation is copied from the result in both cases.
      ''' </summary>
      Public Function Main_Save() As Boolean
         With _cfg.Fields
            Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_FBARAsset.Save(.TaxReturnID, .ForeignAccountYNAnswerIDComboBox.SelectedValue, .FBARAssetYNAnswerIDComboBox.SelectedValue, .FBARFiledYNAnswerIDComboBox.SelectedValue, .FBARFilingReqYNAnswerIDComboBox.SelectedValue)
            If result.Success Then
               .TaxReturnID = result.ReturnValue
               IsDirty = False
            Else
               If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
               MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
         End With
      End Function

#End Region

   End Class

End Namespace
