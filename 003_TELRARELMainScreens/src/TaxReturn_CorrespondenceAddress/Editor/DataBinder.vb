' Binds a correspondence-address editing screen to the data for one tax return. It fills the
' form's fields and combo boxes from a stored row and three lookup lists, and writes the control
' values back on save. RefreshControls drives loading: on the first call it clears every field and
' takes the tax return ID from the spawn parameters. It then has LoadScreenData put the row into
' SCREENDATA.CacheItem, which every later read in the refresh uses. Main_PreSave gates saving and
' Main_Save persists the row, and the ID that Main_Save returns feeds the next refresh. IsDirty is
' cleared here after a construction, a completed refresh or a successful save, and is never set
' here.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports CSSDP = TELRAREL.Common.DAL.Silos.TaxReturn_CorrespondenceAddress

Namespace TaxReturn_CorrespondenceAddress.Editor
    Public Class DataBinder

        ''' <summary>
        ''' Holds the configuration whose Fields, flags and spawn parameters every method reads and
        ''' writes through With blocks.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Throws ScreenDataException when the fetch fails or does not give a single row, so the
        ''' callers' reads of one row can rely on it being there.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .TaxReturnID.HasValue Then

                    ' The Nothing argument is passed as given to the data layer's Get for this tax
                    ' return.
                    Dim item As CacheItem = RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.Get(.TaxReturnID, Nothing)

                    If Not item.Success Then
                        ' The fetch failed; the two cases differ only in the second flag passed to
                        ' the exception.
                        Throw New ScreenDataException(item, False, False)
                    ElseIf Not item.IsSingleRow Then
                        Throw New ScreenDataException(item, True, False)
                    End If

                    ' With no tax return ID the cache item is cleared, so RefreshControls guards
                    ' every read from it with the same HasValue test.
                    SCREENDATA.CacheItem = item
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' Loads the screen in a fixed order: reset on first use, fetch the row, then for each
        ''' lookup fetch the list, bind the combo and only then select the stored ID. Events stay
        ''' suppressed throughout so these assignments do not trigger handlers.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then

                    ' Runs only before the configuration is initialised, so a later refresh keeps
                    ' the current TaxReturnID (for example the one Main_Save stored) instead of
                    ' reverting to the spawn parameter.
                    .ClientID = Nothing

                    .IsNotValidNationality = False

                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False

                    .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue = Nothing
                    .CorrespondenceApartmentNoTextBox.Value = Nothing
                    .CorrespondenceCountryIDComboBox.SelectedValue = Nothing
                    .CorrespondenceCountyTextBox.Value = Nothing
                    .CorrespondencePostCodeTextBox.Value = Nothing
                    .CorrespondenceStreetAddressTextBox.Value = Nothing
                    .CorrespondenceTownTextBox.Value = Nothing
                    .CorrespondenceUSStateIDComboBox.SelectedValue = Nothing

                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                ' -----------------------------------------------------
                ' Load Screen Data
                ' -----------------------------------------------------
                LoadScreenData()
                ' -----------------------------------------------------

                If _cfg.IsAbortAndClose Then
                    ' Events must be switched back on before leaving early, or they would stay
                    ' suppressed after the abort; IsDirty is not reset on this path.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                If .TaxReturnID.HasValue Then
                    ' Without a tax return ID CacheItem is Nothing, so calling GetSingleValue
                    ' would throw; every field read below carries the same guard.
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(CSSDP.Fields.CLIENTID, True)
                End If


                If .TaxReturnID.HasValue Then
                    .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(CSSDP.Fields.ISNOTVALIDNATIONALITY, True)
                End If


                If .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(CSSDP.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If

                SCREENDATA.CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False,
                                                                                    Nothing,
                                                                                    True,
                                                                                    Nothing)


                ' A failed lookup fetch stops the whole refresh with an exception instead of
                ' leaving the combo without items.
                If Not SCREENDATA.CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM, False, False)
                Else
                    ' Binds the lookup rows with the ID column as the value and the name column as
                    ' the text, before the stored ID is selected at 110, so the selection is made
                    ' against the loaded list.
                    .CorrespondenceAddressYNAnswerIDComboBox.Initialize(SCREENDATA.CorrespondenceAddressYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondenceAddressYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(CSSDP.Fields.CORRESPONDENCEADDRESSYNANSWERID, True)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondenceApartmentNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CSSDP.Fields.CORRESPONDENCEAPARTMENTNO, True)
                End If

                SCREENDATA.CorrespondenceCountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing,
                                                                                    False,
                                                                                    False,
                                                                                    True,
                                                                                    Nothing)


                If Not SCREENDATA.CorrespondenceCountryIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.CorrespondenceCountryIDComboBox_CACHEITEM, False, False)
                Else
                    ' Same pattern as the yes/no combo: the list is bound before the saved country
                    ' ID is applied below.
                    .CorrespondenceCountryIDComboBox.Initialize(SCREENDATA.CorrespondenceCountryIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYID, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondenceCountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(CSSDP.Fields.CORRESPONDENCECOUNTRYID, True)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondenceCountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CSSDP.Fields.CORRESPONDENCECOUNTY, True)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondencePostCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CSSDP.Fields.CORRESPONDENCEPOSTCODE, True)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondenceStreetAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CSSDP.Fields.CORRESPONDENCESTREETADDRESS, True)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondenceTownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CSSDP.Fields.CORRESPONDENCETOWN, True)
                End If

                SCREENDATA.CorrespondenceUSStateIDComboBox_CACHEITEM = RENNONOR.DataLayer.USState.Get(Nothing,
                                                                                    False,
                                                                                    Nothing)


                If Not SCREENDATA.CorrespondenceUSStateIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.CorrespondenceUSStateIDComboBox_CACHEITEM, False, False)
                Else
                    ' The state list is bound before the saved state ID is applied below.
                    .CorrespondenceUSStateIDComboBox.Initialize(SCREENDATA.CorrespondenceUSStateIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.USState.Fields.USSTATEID, TELRAREL.Common.DAL.Silos.USState.Fields.USSTATENAME)
                End If


                If .TaxReturnID.HasValue Then
                    .CorrespondenceUSStateIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(CSSDP.Fields.CORRESPONDENCEUSSTATEID, True)
                End If


                WFSV.IsSuppressEvents = False

                ' Values just loaded from storage count as unchanged, so the dirty flag is cleared
                ' only after all assignments are done.
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

            With _cfg.Fields

            End With

        End Sub

        ''' <summary>
        ''' Returns True when no message was collected; otherwise it shows all messages in one box,
        ''' one per line, and returns False so the caller can hold back the save.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim msg As New List(Of String)

                If msg.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, msg), False)
                End If

                Return msg.Count = 0

            End With


        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields

                ' Sends the current control values as they stand, so a combo with no selection
                ' sends its SelectedValue of Nothing.
                Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.Save(
                                                TaxReturnID:=.TaxReturnID,
                                                CorrespondenceAddressYNAnswerID:=.CorrespondenceAddressYNAnswerIDComboBox.SelectedValue,
                                                CorrespondenceTown:=.CorrespondenceTownTextBox.Value,
                                                CorrespondenceCountryID:=.CorrespondenceCountryIDComboBox.SelectedValue,
                                                CorrespondenceCounty:=.CorrespondenceCountyTextBox.Value,
                                                CorrespondenceUSStateID:=.CorrespondenceUSStateIDComboBox.SelectedValue,
                                                CorrespondencePostCode:=.CorrespondencePostCodeTextBox.Value,
                                                CorrespondenceApartmentNo:=.CorrespondenceApartmentNoTextBox.Value,
                                                CorrespondenceStreetAddress:=.CorrespondenceStreetAddressTextBox.Value)


                If Not result.Success Then
                    ' Only failures flagged as not being validation failures are logged; every
                    ' failure is shown to the user.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                Else
                    ' Stores the ID returned by the save, so a tax return without one gains its ID
                    ' here and a later RefreshControls reads that row.
                    .TaxReturnID = result.ReturnValue
                    IsDirty = False
                End If

                ' Copied whether the save succeeded or not, so the configuration reflects the
                ' latest attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success

            End With

        End Function

    End Class
End Namespace
