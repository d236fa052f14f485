' Moves one non-US trust record between the data layer and the editor's controls. RefreshControls
' resets state on first use and calls LoadScreenData to cache the record in the shared SCREENDATA
' module. It then fills the hidden fields and both yes/no combo boxes from that cache while
' control events are suppressed. Main_PreSave gates saving, and Main_Save writes the two combo
' selections back and adopts the returned ID, so later saves and refreshes address the same
' record.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_NonUSTrust.Editor

    Public Class DataBinder
        ''' <summary>
        ''' Shared configuration whose Fields supply both the controls and the record state that is
        ''' read and written here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared after each refresh and each successful save, so it reflects only changes made
        ''' since then.
        ''' </summary>
        Public Property IsDirty As Boolean
        Public Sub New(ByVal configuration As Configuration)
            IsDirty = False
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the record for the current TaxReturnID and requires a successful result with
        ''' exactly one row; either failure raises ScreenDataException, and the second argument
        ''' tells the two cases apart. With no ID the cached record is cleared, and the rest of the
        ''' class then skips every record read.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    Dim cacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.Get(.TaxReturnID, Nothing)
                    If cacheItem.Success = False Then Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
                    If cacheItem.IsSingleRow = False Then Throw New Common.Structures.ScreenDataException(cacheItem, True, False)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Stops control events while values are set in code, so the SelectedValueChanged
                ' handlers wired by Controller don't react to loading; suppression is lifted again
                ' on the early return and at the end.
                WFSV.IsSuppressEvents = True

                ' The reset happens only before initialisation; later refreshes keep the current
                ' TaxReturnID, including one assigned by Main_Save.
                If _cfg.IsInitialised = False Then
                    .ClientID = Nothing
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .NonUSTrustQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                    .NonUSTrustYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                LoadScreenData()
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' Record values are read only when an ID exists; otherwise the values already held
                ' are left as they are.
                If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTrust.Fields.CLIENTID, True)
                If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSTrust.Fields.ISNOTVALIDNATIONALITY, True)
                If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSTrust.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                ' Each combo gets its own lookup, fetched with different arguments and stored in
                ' SCREENDATA. The list is loaded before the saved selection is applied, so the
                ' selected ID can match an entry.
                SCREENDATA.NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(True, Nothing, False, Nothing)
                If SCREENDATA.NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM.Success = False Then
                    Throw New Common.Structures.ScreenDataException(SCREENDATA.NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM, False, False)
                End If
                .NonUSTrustQuestionnaireYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID.HasValue Then .NonUSTrustQuestionnaireYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTrust.Fields.NONUSTRUSTQUESTIONNAIREYNANSWERID, True)

                SCREENDATA.NonUSTrustYNAnswerIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If SCREENDATA.NonUSTrustYNAnswerIDComboBox_CACHEITEM.Success = False Then
                    Throw New Common.Structures.ScreenDataException(SCREENDATA.NonUSTrustYNAnswerIDComboBox_CACHEITEM, False, False)
                End If
                .NonUSTrustYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSTrustYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID.HasValue Then .NonUSTrustYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSTrust.Fields.NONUSTRUSTYNANSWERID, True)

                WFSV.IsSuppressEvents = False
                ' Loading values in code is not a user edit.
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Returns True to allow the save; any collected messages are shown together in one box and
        ''' block it.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim messages As New List(Of String)

                If messages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, messages), False)
                Return (messages.Count = 0)
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim result = Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.Save(.TaxReturnID,
                                                                                     .NonUSTrustYNAnswerIDComboBox.SelectedValue,
                                                                                     .NonUSTrustQuestionnaireYNAnswerIDComboBox.SelectedValue,
                                                                                     Nothing,
                                                                                     Nothing)
                If result.Success Then
                    ' Adopting the returned ID makes further saves and refreshes address the same
                    ' record.
                    .TaxReturnID = result.ReturnValue
                    IsDirty = False

                Else
                    ' Only non-validation failures are logged; the user sees the error message in
                    ' both cases.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSTrust\TaxReturn_NonUSTrust.Editor\DataBinder.vb", "Main_Save")
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Recorded whether the save succeeded or not.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function
    End Class

End Namespace
