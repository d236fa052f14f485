' Loads, shows and saves one non-US partnership tax return record in the editor. RefreshControls
' clears the fields on first use and takes the TaxReturnID from the spawn parameters. It then
' calls LoadScreenData to cache the single matching row, copies that row's values into the fields
' and controls, and fills the yes/no answer combo box. Main_PreSave reports whether saving may go
' ahead, and Main_Save writes the combo value and the notes back, keeping the returned ID. IsDirty
' is cleared after each refresh and each successful save.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Namespace TaxReturn_NonUSPartnership.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean
#Region "ScreenType Variables"
        Public Sub New(ByVal configuration As Configuration)
            IsDirty = False
            _cfg = configuration
            IsDirty = False
        End Sub 'New

        ''' <summary>
        ''' With an ID, the fetched item must both succeed and hold exactly one row, or a
        ''' ScreenDataException is thrown; only the row-count failure passes True as its second
        ''' argument. Without an ID the cache is cleared, which means a new, unsaved record.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID IsNot Nothing Then
                    Dim LoadedCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSPartnership.Get(.TaxReturnID, Nothing)
                    If Not LoadedCacheItem.Success Then
                        Throw New ScreenDataException(LoadedCacheItem, False, False)
                    End If
                    If Not LoadedCacheItem.IsSingleRow Then
                        Throw New ScreenDataException(LoadedCacheItem, True, False)
                    End If
                    SCREENDATA.CacheItem = LoadedCacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub 'LoadScreenData

        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                ' Fields are reset only on the first refresh. Later refreshes keep the current
                ' TaxReturnID, including one set by a save, so that row is reloaded.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .NonUSPartnershipNotesTextBox.Value = Nothing
                    .NonUSPartnershipYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If
                LoadScreenData()

                ' The events flag is restored before the early return so the closing form is not
                ' left with events suppressed.
                If _cfg.IsAbortAndClose Then
                    'Exit immediately if the form cannot load
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' Each value is read only when an ID exists. For a new record the fields keep the
                ' values cleared at initialisation.
                If .TaxReturnID IsNot Nothing Then
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.CLIENTID, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.ISNOTVALIDNATIONALITY, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .NonUSPartnershipNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.NONUSPARTNERSHIPNOTES, True)
                End If
                ' The answer list is reloaded on every refresh, whether or not there is an ID, and
                ' a failed load stops the refresh with an exception.
                SCREENDATA.NonUSPartnershipYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.NonUSPartnershipYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.NonUSPartnershipYNAnswerIDComboBox_CACHEITEM, False, False)
                End If
                .NonUSPartnershipYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSPartnershipYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
                ' This runs after Initialize so the stored answer ID is applied to the freshly
                ' bound list.
                If .TaxReturnID IsNot Nothing Then
                    .NonUSPartnershipYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.NONUSPARTNERSHIPYNANSWERID, True)
                End If
                WFSV.IsSuppressEvents = False
                ' The field assignments above may have raised change events, so the flag is
                ' cleared only once every control is filled.
                IsDirty = False 'Suppress isdirty from field events, always should be false after initialisation
            End With
        End Sub 'RefreshControls

        Public Sub SetControlInitialValues()
        End Sub 'SetControlInitialValues

        ''' <summary>
        ''' Any collected messages are shown joined by new lines, and the function returns False, so
        ''' a single message is enough to block the save.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            'Perform any validation or other pre save logic here
            With _cfg.Fields
                Dim PreSaveValidationMessages As New List(Of String)
                'Make sure that there are no entries for PreSaveValidationMessages before you save, if there are then abort the save and present the message to the user
                If PreSaveValidationMessages.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, PreSaveValidationMessages), False)
                End If
                Return PreSaveValidationMessages.Count = 0
            End With
        End Function 'Main_PreSave

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' A Nothing TaxReturnID means the record is new. On success the returned value
                ' becomes the ID, so later saves pass that ID instead.
                Dim SaveResult As ProcResult = RENNONOR.DataLayer.TaxReturn_NonUSPartnership.Save(.TaxReturnID, .NonUSPartnershipYNAnswerIDComboBox.SelectedValue, .NonUSPartnershipNotesTextBox.Value, Nothing, Nothing)
                If SaveResult.Success Then
                    .TaxReturnID = SaveResult.ReturnValue
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged; validation failures are just shown
                    ' to the user.
                    If SaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(SaveResult)
                    MessageBoxHelper.ShowOK(SaveResult.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' The row-version flag is copied whether the save succeeded or failed.
                _cfg.HasRowVersionValidation = SaveResult.HasRowVersionValidation
                'Return if the save completed or not
                Return SaveResult.Success
            End With
        End Function 'Main_Save
#End Region
    End Class 'DataBinder
End Namespace
