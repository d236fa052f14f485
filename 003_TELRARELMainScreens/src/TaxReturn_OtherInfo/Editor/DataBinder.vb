' Moves data between the TaxReturn_OtherInfo row and the editor controls. RefreshControls clears
' the fields on first load and takes the TaxReturnID from the spawn parameters. It then has
' LoadScreenData fetch the single row into SCREENDATA.CacheItem, and copies the row's values and
' two yes/no answer lists into the fields and combo boxes. Main_Save sends the edited answers and
' text back through the data layer and keeps the returned TaxReturnID. IsDirty is cleared after
' each full load and after each successful save.
Imports RalnoRo.WinForms

Namespace TaxReturn_OtherInfo.Editor

    Public Class DataBinder

#Region " Variables "

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Read by Configuration.Refresh to force a reload; set back to False after a load and
        ''' after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region " Construction and Initialisation "

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

#End Region

#Region " Refresh Screen Data "

        ''' <summary>
        ''' Throws ScreenDataException when the fetch fails or does not return exactly one row; in
        ''' both cases the earlier CacheItem is left unchanged, because the assignment comes only
        ''' after the checks.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                ' Scenario 1
                ' When: No TaxReturnID 
                ' Then: Do not load (there is no data to load)

                ' Scenario 2
                ' When: TaxReturnID is Set
                ' Then: Load SCREENDATA.CacheItem from TaxReturn_OtherInfo keyed by the TaxReturnID

                If .TaxReturnID IsNot Nothing Then
                    Dim cacheItem = RENNONOR.DataLayer.TaxReturn_OtherInfo.Get(.TaxReturnID)

                    If Not cacheItem.Success Then
                        Throw New Common.Structures.ScreenDataException(cacheItem)
                    Else
                        If cacheItem.IsSingleRow = False Then Throw New Common.Structures.ScreenDataException(cacheItem, True)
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

                ' Only the first load wipes the fields and takes TaxReturnID from SpawnParameters;
                ' later reloads keep the current TaxReturnID, which a save may have replaced.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing

                    .OtherFileYNAnswerIDComboBox.SelectedValue = Nothing
                    .OtherInfoTextTextBox.Value = Nothing
                    .OtherInfoYNAnswerIDComboBox.SelectedValue = Nothing

                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                ' The Finally turns event suppression off on every exit, including exceptions that
                ' propagate up to Configuration.Refresh.
                Try
                LoadScreenData()
                ' Leaves the controls as they are when the screen is already marked to abort.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each read is guarded by TaxReturnID because CacheItem is Nothing when there is
                ' no ID.
                If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_OtherInfo.Fields.CLIENTID, True)
                If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_OtherInfo.Fields.ISNOTVALIDNATIONALITY, True)
                If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_OtherInfo.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_OtherInfo.Fields.VERSIONNO, True)

                ' Both combo boxes get the same YNAnswer list request but keep separate cache
                ' items; each list is loaded into its combo before that combo's SelectedValue is
                ' set from the row.
                SCREENDATA.OtherFileYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.OtherFileYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(SCREENDATA.OtherFileYNAnswerIDComboBox_CACHEITEM)
                Else
                    .OtherFileYNAnswerIDComboBox.Initialize(SCREENDATA.OtherFileYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                End If
                If .TaxReturnID IsNot Nothing Then .OtherFileYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERFILEYNANSWERID, True)
                If .TaxReturnID IsNot Nothing Then .OtherInfoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERINFOTEXT, True)
                SCREENDATA.OtherInfoYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.OtherInfoYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New Common.Structures.ScreenDataException(SCREENDATA.OtherInfoYNAnswerIDComboBox_CACHEITEM)
                Else
                    .OtherInfoYNAnswerIDComboBox.Initialize(SCREENDATA.OtherInfoYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                End If
                If .TaxReturnID IsNot Nothing Then .OtherInfoYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERINFOYNANSWERID, True)

                WFSV.IsSuppressEvents = False
                ' A completed load matches the stored row, so there are no unsaved edits.
                IsDirty = False
                Finally
                    WFSV.IsSuppressEvents = False
                End Try
            End With

        End Sub

#End Region

#Region " Set Initial State of Controls "

        Public Sub SetControlInitialValues()


        End Sub

#End Region

#Region " Save "

        ''' <summary>
        ''' Returns True only when errorList is empty; otherwise its messages are shown together in
        ''' one box, one per line.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorList As New List(Of String)

                If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList))

                Return (errorList.Count = 0)
            End With
        End Function

        ''' <summary>
        ''' Saves TaxReturnID with both selected answers and the text. On success the returned value
        ''' becomes the new TaxReturnID, so a later reload reads the saved row. On failure the user
        ''' always sees UserErrorMessage, and only non-validation failures are also logged.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields
                Dim procResult = RENNONOR.DataLayer.TaxReturn_OtherInfo.Save(.TaxReturnID,
                                                                         .OtherInfoYNAnswerIDComboBox.SelectedValue,
                                                                         CType(.OtherInfoTextTextBox.Value, String),
                                                                         .OtherFileYNAnswerIDComboBox.SelectedValue
)

                If procResult.Success Then
                    .TaxReturnID = procResult.ReturnValue
                    Me.IsDirty = False
                Else
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult)
                    End If
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If

                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success
            End With
        End Function

#End Region

    End Class


End Namespace
