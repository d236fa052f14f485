' Loads one tax return type caption record into an editor screen's fields and writes edits back
' through the data layer. RefreshControls first resets the fields when the configuration is not
' yet initialised. LoadScreenData then caches the record's row in SCREENDATA.CacheItem whenever an
' ID is present. Each control is then filled from that row or, for a new record on first load,
' from the spawn parameters. Main_Save and Delete act on the values held in the configuration's
' Fields and report failures in a message box. IsDirty is cleared only after a completed refresh
' or a successful save.
Imports TELRAREL.Common.DAL.Extensions.DataRowExtensions
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturnTypeCaption.Editor

    Public Class DataBinder
        ''' <summary>
        ''' Shared with the rest of the screen; its Fields are both read to fill controls and
        ''' written back, for example the ID returned by a save.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Within this class it is only ever set to False.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fills SCREENDATA.CacheItem for RefreshControls, which must call this before reading any
        ''' row value.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .TaxReturnTypeCaptionID.HasValue Then
                    Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturnTypeCaption_All.Get(.TaxReturnTypeCaptionID)
                    ' A failed fetch throws; a fetch that succeeds with zero or several rows
                    ' throws through the second constructor overload, so later GetSingleValue
                    ' calls always read exactly one row.
                    If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem)
                    If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True)
                    SCREENDATA.CacheItem = screenCacheItem
                Else
                    ' With no ID there is no record to read, so any row cached by a previous
                    ' refresh is dropped.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        Public Sub RefreshControls()
            Dim screenFields As Fields = _cfg.Fields

            ' The flag stays True for the whole fill and is set back to False on every exit: the
            ' abort return, the Catch and the normal end.
            WFSV.IsSuppressEvents = True
            Try

            ' On the first refresh every field is cleared, so nothing from an earlier state leaks
            ' into the new screen.
            If Not _cfg.IsInitialised Then
                screenFields.CaptionID = Nothing
                screenFields.TaxReturnTypeCaptionID = Nothing
                screenFields.TaxReturnTypeID = Nothing
                screenFields.TrafficLightID = Nothing
                screenFields.CaptionTextBox.Value = Nothing
                screenFields.CCHExportQuestionInfoStatusIDComboBox.SelectedValue = Nothing
                screenFields.CCHImportQuestionInfoStatusIDComboBox.SelectedValue = Nothing
                screenFields.ColumnNameTextBox.Value = Nothing
                screenFields.CopyQuestionInfoStatusIDComboBox.SelectedValue = Nothing
                screenFields.InternalNotesTextBox.Value = Nothing
                screenFields.MasterCaptionTextBox.Value = Nothing
                screenFields.ScreenFullCaptionTextBox.Value = Nothing
                screenFields.TaxReturnTypeFullNameTextBox.Value = Nothing

                ' Seeding the ID from the spawn parameters is what lets LoadScreenData below find
                ' an existing record; a spawn with no ID produces a new, empty record.
                screenFields.TaxReturnTypeCaptionID = _cfg.SpawnParameters.TaxReturnTypeCaptionID

            End If

            LoadScreenData()

            ' This early return leaves IsDirty unchanged.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            ' Each field follows the same three-way rule: existing record, take the cached column;
            ' new record on first load, take the spawn parameter; new record on a later refresh,
            ' keep what the control already holds. For example, with no ID and IsInitialised True,
            ' CaptionID is left as the user set it.
            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.CaptionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnTypeCaption_All.Fields.CAPTIONID)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.CaptionID = _cfg.SpawnParameters.CaptionID
            End If

            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.TaxReturnTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnTypeCaption_All.Fields.TAXRETURNTYPEID)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.TaxReturnTypeID = _cfg.SpawnParameters.TaxReturnTypeID
            End If

            ' This field has no spawn-parameter fallback, so for a new record it keeps the Nothing
            ' set by the first-load reset.
            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnTypeCaption_All.Fields.TRAFFICLIGHTID)
            End If

            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.CaptionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturnTypeCaption_All.Fields.CAPTION)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.CaptionTextBox.Value = _cfg.SpawnParameters.Caption
            End If

            ' Initialize the comboBox itemsource
            SCREENDATA.CCHExportQuestionInfoStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.QuestionInfoStatus.Get()
            ' Each of the three status combos fetches its own list and fails the whole refresh if
            ' that fetch fails. Initialize runs before SelectedValue is assigned, so the selection
            ' is applied to a populated list.
            If Not SCREENDATA.CCHExportQuestionInfoStatusIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CCHExportQuestionInfoStatusIDComboBox_CACHEITEM)
            screenFields.CCHExportQuestionInfoStatusIDComboBox.Initialize(SCREENDATA.CCHExportQuestionInfoStatusIDComboBox_CACHEITEM.Data, QuestionInfoStatus.Fields.QUESTIONINFOSTATUSID, QuestionInfoStatus.Fields.QUESTIONINFOSTATUSNAME)

            ' Wire up the ID to the screen
            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.CCHExportQuestionInfoStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnTypeCaption_All.Fields.CCHEXPORTQUESTIONINFOSTATUSID)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.CCHExportQuestionInfoStatusIDComboBox.SelectedValue = _cfg.SpawnParameters.CCHExportQuestionInfoStatusID
            End If

            ' Initialize the comboBox itemsource
            SCREENDATA.CCHImportQuestionInfoStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.QuestionInfoStatus.Get()
            If Not SCREENDATA.CCHImportQuestionInfoStatusIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CCHImportQuestionInfoStatusIDComboBox_CACHEITEM)
            screenFields.CCHImportQuestionInfoStatusIDComboBox.Initialize(SCREENDATA.CCHImportQuestionInfoStatusIDComboBox_CACHEITEM.Data, QuestionInfoStatus.Fields.QUESTIONINFOSTATUSID, QuestionInfoStatus.Fields.QUESTIONINFOSTATUSNAME)

            ' Wire up the ID to the screen
            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.CCHImportQuestionInfoStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnTypeCaption_All.Fields.CCHIMPORTQUESTIONINFOSTATUSID)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.CCHImportQuestionInfoStatusIDComboBox.SelectedValue = _cfg.SpawnParameters.CCHImportQuestionInfoStatusID
            End If

            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.ColumnNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturnTypeCaption_All.Fields.COLUMNNAME)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.ColumnNameTextBox.Value = _cfg.SpawnParameters.ColumnName
            End If

            ' Initialize the comboBox itemsource
            SCREENDATA.CopyQuestionInfoStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.QuestionInfoStatus.Get()
            If Not SCREENDATA.CopyQuestionInfoStatusIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CopyQuestionInfoStatusIDComboBox_CACHEITEM)
            screenFields.CopyQuestionInfoStatusIDComboBox.Initialize(SCREENDATA.CopyQuestionInfoStatusIDComboBox_CACHEITEM.Data, QuestionInfoStatus.Fields.QUESTIONINFOSTATUSID, QuestionInfoStatus.Fields.QUESTIONINFOSTATUSNAME)

            ' Wire up the ID to the screen
            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.CopyQuestionInfoStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturnTypeCaption_All.Fields.COPYQUESTIONINFOSTATUSID)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.CopyQuestionInfoStatusIDComboBox.SelectedValue = _cfg.SpawnParameters.CopyQuestionInfoStatusID
            End If

            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.InternalNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturnTypeCaption_All.Fields.INTERNALNOTES)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.InternalNotesTextBox.Value = _cfg.SpawnParameters.InternalNotes
            End If

            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.MasterCaptionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturnTypeCaption_All.Fields.MASTERCAPTION)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.MasterCaptionTextBox.Value = _cfg.SpawnParameters.MasterCaption
            End If

            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.ScreenFullCaptionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturnTypeCaption_All.Fields.SCREENFULLCAPTION)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.ScreenFullCaptionTextBox.Value = _cfg.SpawnParameters.ScreenFullCaption
            End If

            If screenFields.TaxReturnTypeCaptionID.HasValue Then
                screenFields.TaxReturnTypeFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxReturnTypeCaption_All.Fields.TAXRETURNTYPEFULLNAME)
            ElseIf (Not _cfg.IsInitialised) Then
                screenFields.TaxReturnTypeFullNameTextBox.Value = _cfg.SpawnParameters.TaxReturnTypeFullName
            End If
            Catch
                ' Events are re-enabled before the exception is rethrown unchanged, which also
                ' covers a ScreenDataException from LoadScreenData. IsDirty keeps its previous
                ' value.
                WFSV.IsSuppressEvents = False
                Throw
            End Try

            WFSV.IsSuppressEvents = False

            ' Reached only after every control was filled, so the freshly loaded values count as
            ' unedited.
            IsDirty = False

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Function GetScreenSubTitle() As String

            With _cfg.Fields
                ' The subtitle tracks the column name currently in the text box, not the stored
                ' value.
                Return .ColumnNameTextBox.Value
            End With

        End Function

        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                ' Messages added here are joined with CRLF into a single message box. The method
                ' returns True only when the list is empty.
                Dim validationMessage As New List(Of String)

                If validationMessage.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessage))
                End If

                Return validationMessage.Count = 0
            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' Only these eight values are sent to the save. The column name, master caption,
                ' full caption, return type full name and traffic light fields are displayed but
                ' not passed.
                Dim pr As ProcResult = RENNONOR.DataLayer.TaxReturnTypeCaption.Save(.CaptionTextBox.Value, .CaptionID, .TaxReturnTypeCaptionID, .TaxReturnTypeID, .CCHExportQuestionInfoStatusIDComboBox.SelectedValue, .CCHImportQuestionInfoStatusIDComboBox.SelectedValue, .CopyQuestionInfoStatusIDComboBox.SelectedValue, .InternalNotesTextBox.Value)

                If pr.Success Then
                    ' Storing the returned ID turns a new record into an existing one, so the next
                    ' save or refresh targets that record.
                    .TaxReturnTypeCaptionID = pr.ReturnValue
                    IsDirty = False
                Else
                    ' Validation failures go only to the user; every other failure is also logged
                    ' before the message is shown.
                    If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                    MessageBoxHelper.ShowOK(pr.UserErrorMessage())
                End If
                ' This is copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation 'Ensure the singleton is set so the concurrency works on next save
                Return pr.Success

            End With

        End Function

        Public Function Delete() As Boolean

            ' Uses the ID currently held in Fields, which for a record created on this screen is
            ' the one stored by Main_Save.
            Dim pr As ProcResult = RENNONOR.DataLayer.TaxReturnTypeCaption.Delete(_cfg.Fields.TaxReturnTypeCaptionID)

            If pr.Success Then
                Return True
            Else
                ' As in Main_Save, only non-validation failures are logged, and the user always
                ' sees the message.
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                MessageBoxHelper.ShowOK(pr.UserErrorMessage())
                Return False
            End If

        End Function

    End Class

End Namespace
