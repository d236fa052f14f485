' Loads the editor's tax return record into Fields and the controls, and saves it back.
' RefreshControls suppresses events and, on first load, resets the fields from SpawnParameters. It
' then fetches the record, reloads the yes/no lookup and copies the values across. The
' ScreenDataException it throws is handled by Configuration.Refresh. Main_Save writes the control
' values, stores the returned ID so later refreshes reload the saved row, and clears IsDirty.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_FATCAAsset.Editor
    Public Class DataBinder

        ''' <summary>
        ''' Reference to the associated configuration
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared after each full reload and each successful save; while True,
        ''' Configuration.Refresh reloads the controls.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DataBinder"/> class.
        ''' </summary>
        ''' <param name="configuration">The configuration which is invoking this instance.</param>
        Public Sub New(ByVal configuration As Configuration)

            ' Set Configuration
            _cfg = configuration
            IsDirty = False
        End Sub

        Private Sub LoadScreenData()

            With _cfg.Fields

                ' A null TaxReturnID means there is no existing record, so the cache is cleared
                ' and the screen starts empty.
                If .TaxReturnID IsNot Nothing Then

                    Dim cacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.Get(.TaxReturnID)

                    ' A failed fetch, or a result that is not a single row, raises
                    ' ScreenDataException; the second form passes True. Configuration.Refresh
                    ' turns either one into an abort and close.
                    If Not cacheItem.Success Then

                        Throw New Common.Structures.ScreenDataException(cacheItem)
                    ElseIf Not cacheItem.IsSingleRow Then

                        Throw New Common.Structures.ScreenDataException(cacheItem, True)

                    Else

                        SCREENDATA.CacheItem = cacheItem

                    End If

                Else

                    SCREENDATA.CacheItem = Nothing

                End If

            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True
                Try

                ' Only on first load are the fields cleared and the ID taken from SpawnParameters;
                ' later refreshes keep the ID in Fields, which Main_Save updates.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .FATCAAssetYNAnswerIDComboBox.SelectedValue = Nothing
                    .FBARAssetCountryTextTextBox.Value = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                ' Load the main Screen Record
                LoadScreenData()

                ' Events are re-enabled before this early return.
                If _cfg.IsAbortAndClose Then

                    WFSV.IsSuppressEvents = False
                    Return

                End If


                ' These reads run only when an ID exists, because with no ID the cache item is
                ' Nothing after LoadScreenData.
                If .TaxReturnID IsNot Nothing Then

                    .ClientID =
                        SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_FATCAAsset.Fields.CLIENTID)

                End If

                If .TaxReturnID IsNot Nothing Then

                    .IsNotValidNationality =
                    SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_FATCAAsset.Fields.ISNOTVALIDNATIONALITY)

                End If

                If .TaxReturnID IsNot Nothing Then

                    .TaxReturnStatusID_IsFinal =
                    SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_FATCAAsset.Fields.TAXRETURNSTATUSID_ISFINAL)

                End If


                ' FATCAAssetYNAnswerIDComboBox

                SCREENDATA.FATCAAssetYNAnswerIDComboBox_CACHEITEM =
                    Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)

                ' The lookup is fetched on every refresh, and a failure throws before the combo
                ' box is initialised.
                If Not SCREENDATA.FATCAAssetYNAnswerIDComboBox_CACHEITEM.Success Then

                    Throw New Common.Structures.ScreenDataException(SCREENDATA.FATCAAssetYNAnswerIDComboBox_CACHEITEM)

                End If

                .FATCAAssetYNAnswerIDComboBox.Initialize(
                    SCREENDATA.FATCAAssetYNAnswerIDComboBox_CACHEITEM.Data _
                    , YNAnswer.Fields.YNANSWERID _
                    , YNAnswer.Fields.YNANSWERNAME
                )

                ' The selected value is set after Initialize, so it matches an item of the freshly
                ' loaded list.
                If .TaxReturnID IsNot Nothing Then

                    .FATCAAssetYNAnswerIDComboBox.SelectedValue =
                        SCREENDATA.CacheItem.GetSingleValue(
                            Of Integer?)(Common.DAL.Silos.TaxReturn_FATCAAsset.Fields.FATCAASSETYNANSWERID)

                End If


                If .TaxReturnID IsNot Nothing Then

                    .FBARAssetCountryTextTextBox.Value =
                        SCREENDATA.CacheItem.GetSingleValue(
                            Of String)(Common.DAL.Silos.TaxReturn_FATCAAsset.Fields.FBARASSETCOUNTRYTEXT)

                End If

                Finally
                ' Runs on every exit, so an exception does not leave events suppressed.
                WFSV.IsSuppressEvents = False
                End Try

                ' Skipped when the method returns early on abort or throws, which leaves IsDirty
                ' as it was.
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()


        End Sub

        ''' <summary>
        ''' Performs screen level business rules before the save process.
        ''' </summary>
        ''' <returns>True if Valid else False. Any messages should be inserted into the messages list.</returns>
        Public Function Main_PreSave() As Boolean


            With _cfg.Fields

                Dim messages As New List(Of String)

                ' With no messages the check passes and True is returned; otherwise they are shown
                ' in one box, joined by CR/LF, and False is returned.
                If messages.Count > 0 Then

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, messages))

                End If

                Return messages.Count = 0

            End With

        End Function

        ''' <summary>
        ''' Performs the specific save process for this screen.
        ''' </summary>
        ''' <returns>True if successful.</returns>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim procResult As ProcResult = Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.Save(
                                  .TaxReturnID,
                                  .FATCAAssetYNAnswerIDComboBox.SelectedValue,
                                              .FBARAssetCountryTextTextBox.Value
                                              )

                If procResult.Success Then

                    ' Storing the returned ID means the next refresh loads this row; for example,
                    ' a record saved with TaxReturnID Nothing is then reloaded by the new ID.
                    .TaxReturnID = procResult.ReturnValue

                    IsDirty = False

                Else
                    ' Only non-validation failures are logged, but the user sees the error message
                    ' either way.
                    If procResult.IsNotValidation Then

                        MainForm.LogScreenProcResultError(procResult)

                    End If

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

                End If

                ' Copied after success or failure, so the configuration knows whether the save met
                ' a row-version check.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success

            End With

        End Function

    End Class

End Namespace
