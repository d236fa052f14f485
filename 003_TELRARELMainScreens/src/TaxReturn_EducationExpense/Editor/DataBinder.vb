' Moves one tax return's education-expense answer between the data layer and the screen's Fields
' object. RefreshControls resets the fields on first use and takes the tax return key from the
' spawn parameters. It then has LoadScreenData put the record into SCREENDATA.CacheItem, copies
' that record's values into Fields, and fills the yes/no combo box from a separately fetched list.
' Main_PreSave and Main_Save then check the screen and write the selection back, and a successful
' save keeps the returned key. State is shared through the Configuration's Fields and the
' SCREENDATA module, and control events are suppressed while values are loaded.
Option Strict On

Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_EducationExpense.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared with Fields; supplies the Fields instance, the spawn parameters and the
        ''' initialised, abort and row-version flags used below.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only ever cleared in this class: at construction, after a refresh and after a successful
        ''' save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        ''' <summary>
        ''' With a key present, a failed fetch or a result that is not exactly one row throws
        ''' ScreenDataException, and the second overload is used for the row-count case; without a
        ''' key the cache is cleared so later reads cannot pick up a previous record.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID IsNot Nothing Then
                    Dim sdResult As CacheItem = RENNONOR.DataLayer.TaxReturn_EducationExpense.Get(.TaxReturnID, Nothing)
                    If Not sdResult.Success Then
                        Throw New Structures.ScreenDataException(sdResult)
                    ElseIf Not sdResult.IsSingleRow Then
                        Throw New Structures.ScreenDataException(sdResult, True)
                    End If

                    SCREENDATA.CacheItem = sdResult
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Set before any control is touched so that assigning SelectedValue below does not
                ' trigger change handlers.
                WFSV.IsSuppressEvents = True

                ' === DO THIS BEFORE CALLING LoadScreenData() ===================================

                If Not _cfg.IsInitialised Then
                    ' Runs only on the first refresh, so a TaxReturnID set later (for example by
                    ' Main_Save) survives later refreshes.
                    .ClientID = Nothing
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .EducationExpenseYNAnswerIDComboBox.SelectedValue = Nothing
                    ' Must be assigned before LoadScreenData, which decides from this key whether
                    ' to fetch or clear the cache.
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                ' === CALL LoadScreenData() =====================================================
                LoadScreenData()

                ' === TEST IF ABORT REQUIRED. IF SO, THEN EXIT SUB ==============================
                If _cfg.IsAbortAndClose = True Then
                    ' Event handling is switched back on before the early exit.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' === DO THIS AFTER CALLING LoadScreenData() ====================================


                If .TaxReturnID IsNot Nothing Then
                    ' Each read is guarded by the key because CacheItem is Nothing when there is
                    ' no key.
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_EducationExpense.Fields.ClientID, True)
                End If   '_cfg.Fields.TaxReturnID IsNot Nothing

                If .TaxReturnID IsNot Nothing Then
                    .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_EducationExpense.Fields.IsNotValidNationality, True)
                End If   '_cfg.Fields.TaxReturnID IsNot Nothing

                If .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_EducationExpense.Fields.TaxReturnStatusID_IsFinal, True)
                End If   '_cfg.Fields.TaxReturnID IsNot Nothing

                ' The lookup list is fetched on every refresh, whatever the key, so a new record
                ' still gets its choices.
                SCREENDATA.EducationExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False,
                                                                                                      Nothing,
                                                                                                      True,
                                                                                                      Nothing)
                If Not SCREENDATA.EducationExpenseYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New Structures.ScreenDataException(SCREENDATA.EducationExpenseYNAnswerIDComboBox_CACHEITEM)
                End If

                ' Binds the fetched rows using the YNAnswer ID and name columns.
                .EducationExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.EducationExpenseYNAnswerIDComboBox_CACHEITEM.Data,
                                                               Silos.YNAnswer.Fields.YNAnswerID,
                                                               Silos.YNAnswer.Fields.YNAnswerName)
                If .TaxReturnID IsNot Nothing Then
                    ' For a new record the selection stays at the Nothing assigned during first
                    ' initialisation.
                    .EducationExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_EducationExpense.Fields.EducationExpenseYNAnswerID, True)
                End If   '_cfg.Fields.TaxReturnID IsNot Nothing
                WFSV.IsSuppressEvents = False

                ' Loading values is not a user edit, so the screen starts clean.
                Me.IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Collects messages into one list, shows them together in one box separated by line
        ''' breaks, and returns True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            Dim errorMessages As New List(Of String)
            With _cfg.Fields
            End With

            If errorMessages.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages))
            End If
            Return (errorMessages.Count = 0)
        End Function

        ''' <summary>
        ''' Sends the current key (Nothing for a new record) and the combo box selection, and
        ''' returns the save's success flag.
        ''' </summary>
        Public Function Main_Save() As Boolean

            Dim pr As ProcResult

            With _cfg.Fields
                pr = RENNONOR.DataLayer.TaxReturn_EducationExpense.Save(.TaxReturnID,
                                                                    .EducationExpenseYNAnswerIDComboBox.SelectedValue,
                                                                    Nothing,
                                                                    Nothing)

                If pr.Success Then
                    ' Keeping the returned key means later saves and refreshes work against the
                    ' stored record.
                    .TaxReturnID = pr.ReturnValue
                    Me.IsDirty = False
                Else
                    ' Only non-validation failures are logged, but every failure shows its user
                    ' message.
                    If pr.IsNotValidation Then
                        MainForm.LogScreenProcResultError(pr)
                    End If
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage)
                End If
                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
            End With

            Return pr.Success
        End Function

    End Class

End Namespace
