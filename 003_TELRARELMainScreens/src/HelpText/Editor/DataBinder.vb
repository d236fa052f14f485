' Moves help-text data between the database layer and the Fields object. RefreshControls resets
' the fields on first open, loads the row for HelpTextID and fills the fields either from that row
' (edit) or from the spawn parameters (add, first open only). Main_Save writes the fields back and
' adopts the returned ID, and Delete removes the row by ID. IsDirty is cleared after each load and
' each successful save.
Imports HelpTextAllFields = TELRAREL.Common.DAL.Silos.HelpText_All.Fields
Imports FileRefFields = TELRAREL.Common.DAL.Silos.FileRef.Fields

Namespace HelpText.Editor

    Public Class DataBinder

#Region "Declarations"

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Read by Configuration.Refresh, where True forces RefreshControls to run again.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region "Methods - Public - Sub New"

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            IsDirty = False

        End Sub

#End Region

#Region "Methods - Private - Load Screen Data"

        ''' <summary>
        ''' With a HelpTextID, a failed fetch or a result that is not exactly one row throws
        ''' ScreenDataException, which Refresh's Catch turns into an abort; without an ID, the cache
        ''' is cleared for add mode.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .HelpTextID IsNot Nothing Then

                    Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.HelpText_All.Get(.HelpTextID, Nothing, False)

                    If Not cacheItem.Success Then

                        Throw New Common.Structures.ScreenDataException(cacheItem, False, False)

                    ElseIf Not cacheItem.IsSingleRow Then

                        Throw New Common.Structures.ScreenDataException(cacheItem, True, False)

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

                ' Reset all Screen Fields/Controls to their default values (if this is first open of this screen)

                WFSV.IsSuppressEvents = True

                ' First open only: every field is cleared, then HelpTextID is taken from the spawn
                ' parameters, and that decides between edit and add below.
                If Not _cfg.IsInitialised Then
                    .CaptionID = Nothing
                    .ColumnFullName = Nothing
                    .FileRefID = Nothing
                    .HasFileRefID = False
                    .HelpTextID = Nothing
                    .ColumnNameTextBox.Value = Nothing
                    .HelpTextTextBox.Value = Nothing
                    .IsActiveCheckBox.IsChecked = False
                    .VideoURLTextBox.Value = Nothing
                    .FileRefFullNameTextBox.Value = Nothing
                    .HelpTextID = _cfg.SpawnParameters.HelpTextID

                End If

                ' Load Screen Data from database etc...

                LoadScreenData()

                ' Stops before filling when an abort has been flagged without an exception,
                ' putting event suppression back first.
                If _cfg.IsAbortAndClose Then

                    WFSV.IsSuppressEvents = False

                    Return

                End If

                ' Fill all Screen Fields/Controls with the values from the SCREENDATA cache item

                If .HelpTextID IsNot Nothing Then
                    ' Rule for each field: read from the loaded row when HelpTextID is set,
                    ' otherwise from the spawn parameters on first open only. For a new record
                    ' spawned with CaptionID 7, CaptionID becomes 7; a later reload while still
                    ' unsaved leaves it unchanged.
                    .CaptionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(HelpTextAllFields.CAPTIONID, True)
                End If

                If .HelpTextID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .CaptionID = _cfg.SpawnParameters.CaptionID
                End If

                If .HelpTextID IsNot Nothing Then
                    .ColumnFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(HelpTextAllFields.COLUMNFULLNAME, True)
                End If

                If .HelpTextID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .ColumnFullName = _cfg.SpawnParameters.ColumnFullName
                End If

                If .HelpTextID IsNot Nothing Then
                    ' FileRefID and HasFileRefID come only from the row; in add mode they keep
                    ' their current values, which are Nothing and False on first open.
                    .FileRefID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(HelpTextAllFields.FILEREFID, True)
                End If

                If .HelpTextID IsNot Nothing Then
                    .HasFileRefID = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(HelpTextAllFields.HASFILEREFID, True)
                End If

                If .HelpTextID IsNot Nothing Then
                    .ColumnNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(HelpTextAllFields.COLUMNNAME, True)
                End If

                If .HelpTextID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .ColumnNameTextBox.Value = _cfg.SpawnParameters.ColumnName
                End If

                If .HelpTextID IsNot Nothing Then
                    .HelpTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(HelpTextAllFields.HELPTEXT, True)
                End If

                If .HelpTextID IsNot Nothing Then
                    .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(HelpTextAllFields.ISACTIVE, True)
                End If

                If .HelpTextID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsActiveCheckBox.IsChecked = _cfg.SpawnParameters.IsActive
                End If

                If .HelpTextID IsNot Nothing Then
                    .VideoURLTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(HelpTextAllFields.VIDEOURL, True)
                End If

                If .HelpTextID IsNot Nothing Then
                    .FileRefFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(HelpTextAllFields.FILEREFFULLNAME, True)
                End If

                ' In add mode with a FileRefID already set, the file's full name is fetched from
                ' the FileRef data instead of the help-text row.
                If .HelpTextID Is Nothing AndAlso .FileRefID IsNot Nothing Then
                    .FileRefFullNameTextBox.Value = CType(RENNONOR.DataLayer.FileRef.Get(.FileRefID, Nothing), Common.DAL.Framework.CacheItem).GetSingleValue(Of String)(FileRefFields.FILEREFFULLNAME, True)

                End If


                WFSV.IsSuppressEvents = False

                ' The controls now match the stored data, so nothing counts as unsaved.
                IsDirty = False

            End With

        End Sub

#End Region

#Region "Methods - Public - Set Control Initial Values"

        ''' <summary>
        ''' Called from ShowScreen after the first Refresh; it has no body.
        ''' </summary>
        Public Sub SetControlInitialValues()

        End Sub

#End Region

#Region "Methods - Public -  Additional Data"

        Public Function GetScreenSubTitle() As String

            ' Used as the header subtitle; in add mode it is whatever ColumnFullName the spawn
            ' parameters supplied.
            Return _cfg.Fields.ColumnFullName

        End Function

#End Region

#Region "Methods - Public - Save"

        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                ' No checks add to this list, so it stays empty, no message is shown and the
                ' function returns True.
                Dim errorMessages As New List(Of String)

                If errorMessages.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errorMessages), False)
                End If

                Return errorMessages.Count = 0

            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' HelpTextID is Nothing for a new record and set for an existing one; the
                ' remaining values come straight from the fields and controls.
                Dim procResult As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.HelpText.Save(
                    .CaptionID,
                    .FileRefID,
                    .HelpTextTextBox.Value,
                    .HelpTextID,
                    .IsActiveCheckBox.IsChecked,
                    .VideoURLTextBox.Value)

                If procResult.Success Then
                    ' Keeping the returned ID means later saves target the same row, and later
                    ' reloads read it from the database.
                    .HelpTextID = procResult.ReturnValue
                    IsDirty = False
                Else

                    ' Only non-validation failures are logged, but the user message is shown for
                    ' every failure.
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult)
                    End If

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)

                End If

                ' Copied from the result whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success

            End With

        End Function

#End Region

#Region "Methods - Public - Delete"

        Public Function Delete() As Boolean

            ' Deletes by the current HelpTextID and returns True on success without any message.
            Dim procResult As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.HelpText.Delete(_cfg.Fields.HelpTextID)

            If procResult.Success Then
                Return True
            End If

            If procResult.IsNotValidation Then
                MainForm.LogScreenProcResultError(procResult)
            End If

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)

            Return False

        End Function

#End Region

    End Class

End Namespace
