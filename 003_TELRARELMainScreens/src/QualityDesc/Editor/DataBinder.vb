' Moves a QA description record and its two lookup lists between the data layer and the editor's
' Fields, and writes edits back. RefreshControls runs with control events suppressed. On first
' load it clears the controls and takes the record ID from SpawnParameters; LoadScreenData then
' fetches the record into SCREENDATA.CacheItem when an ID is present. Each combo is filled from
' its own lookup query and then given a value, from the record in edit mode or from
' SpawnParameters in add mode on first load. Main_Save and Delete call the data layer and show
' failures to the user, logging only non-validation failures.
Imports TELRAREL.Common.Structures

Namespace QualityDesc.Editor
    Public Class DataBinder
        ''' <summary>
        ''' Owning configuration; it supplies Fields, SpawnParameters and the IsInitialised and
        ''' abort flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared after a full reload and after a successful save. When it is True,
        ''' Configuration.Refresh reloads the controls.
        ''' </summary>
        Public Property IsDirty() As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Edit mode (ID present) requires a successful query returning exactly one row; otherwise
        ''' it throws a ScreenDataException, with True as the second argument only in the row-count
        ''' case. In add mode the cached record is set to Nothing.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                If .QualityDescID IsNot Nothing Then ' Edit
                    Dim myCacheItem = Common.Helpers.RENNONOR.DataLayer.QualityDesc.Get(.QualityDescID, Nothing, Nothing)

                    If myCacheItem.Success = False Then
                        Throw New ScreenDataException(myCacheItem, False, False)
                    End If

                    If myCacheItem.IsSingleRow = False Then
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
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                ' Only the first load clears the controls and reads the ID from SpawnParameters.
                ' Later reloads keep the current ID, such as one assigned by Main_Save.
                If _cfg.IsInitialised = False Then
                    .QualityDescID = Nothing

                    .CommsQualityDescTextBox.Value = Nothing

                    .JobTitleGroupIDComboBox.SelectedValue = Nothing

                    .PaperQualityDescTextBox.Value = Nothing

                    .TeamRoleIDComboBox.SelectedValue = Nothing

                    .WorkQualityDescTextBox.Value = Nothing

                    .QualityDescID = _cfg.SpawnParameters.QualityDescID
                End If

                LoadScreenData()

                ' Stops before any control is filled when the screen is already aborting.
                If _cfg.IsAbortAndClose Then
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                If .QualityDescID IsNot Nothing Then ' Edit
                    ' Text Data
                    .CommsQualityDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.COMMSQUALITYDESC, True)
                End If

                ' ComboBox Data
                SCREENDATA.JobTitleGroupIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.JobTitleGroup.Get()
                ' A failed lookup throws, which Configuration.Refresh catches and turns into
                ' SetAbortAndClose.
                If SCREENDATA.JobTitleGroupIDComboBox_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(SCREENDATA.JobTitleGroupIDComboBox_CACHEITEM, False, False)
                End If
                ' Binds the combo to the lookup rows using the ID column and the name column.
                .JobTitleGroupIDComboBox.Initialize(SCREENDATA.JobTitleGroupIDComboBox_CACHEITEM.Data,
                                                 TELRAREL.Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPID, TELRAREL.Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPNAME)
                If .QualityDescID IsNot Nothing Then ' Edit
                    .JobTitleGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.JOBTITLEGROUPID, True)
                End If

                ' Spawn defaults apply only to a new record on first load; later reloads of an
                ' unsaved record do not reapply them.
                If .QualityDescID Is Nothing AndAlso _cfg.IsInitialised = False Then ' Add
                    .JobTitleGroupIDComboBox.SelectedValue = _cfg.SpawnParameters.JobTitleGroupID
                End If

                ' Text Data
                If .QualityDescID IsNot Nothing Then ' Edit
                    .PaperQualityDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.PAPERQUALITYDESC, True)
                End If

                ' ComboBox Data
                SCREENDATA.TeamRoleIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.TeamRole.Get(Nothing, False, True)
                If SCREENDATA.TeamRoleIDComboBox_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(SCREENDATA.TeamRoleIDComboBox_CACHEITEM, False, False)
                End If
                .TeamRoleIDComboBox.Initialize(SCREENDATA.TeamRoleIDComboBox_CACHEITEM.Data,
                                                 TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME)
                If .QualityDescID IsNot Nothing Then ' Edit
                    .TeamRoleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.TEAMROLEID, True)
                End If

                If .QualityDescID Is Nothing AndAlso _cfg.IsInitialised = False Then ' Add
                    .TeamRoleIDComboBox.SelectedValue = _cfg.SpawnParameters.TeamRoleID
                End If

                ' Text Data
                If .QualityDescID IsNot Nothing Then ' Edit
                    .WorkQualityDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.QualityDesc.Fields.WORKQUALITYDESC, True)
                End If

                ' After a complete reload the controls match the stored data, so the binder is
                ' marked clean. The Finally block lifts event suppression even when a lookup
                ' throws.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                IsDirty = False
                Finally
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

#Region "Business Logic"
        ''' <summary>
        ''' Gathers validation messages, shows them in one box joined by CR+LF, and returns True
        ''' only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim myMessages As New List(Of String)

                If myMessages.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), myMessages), False)
                End If

                Return myMessages.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Passes the current ID, which is Nothing for a new record, with every control value. On
        ''' success the returned ID is stored, so later saves and reloads treat the record as an
        ''' edit.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim myResult = Common.Helpers.RENNONOR.DataLayer.QualityDesc.Save(
                     .QualityDescID,
                     .TeamRoleIDComboBox.SelectedValue,
                     .JobTitleGroupIDComboBox.SelectedValue,
                     .CommsQualityDescTextBox.Value,
                     .PaperQualityDescTextBox.Value,
                     .WorkQualityDescTextBox.Value)

                If myResult.Success Then
                    .QualityDescID = myResult.ReturnValue
                    IsDirty = False
                Else
                    ' Validation failures are shown to the user but not logged; other failures are
                    ' logged as well.
                    If myResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(myResult)
                    End If
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(myResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied whether or not the save succeeded, so the configuration always reflects
                ' the latest attempt.
                _cfg.HasRowVersionValidation = myResult.HasRowVersionValidation

                Return myResult.Success
            End With
        End Function

        ''' <summary>
        ''' Deletes the record whose ID is currently held in Fields, reporting failures the same way
        ''' as Main_Save.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim myResult = Common.Helpers.RENNONOR.DataLayer.QualityDesc.Delete(_cfg.Fields.QualityDescID)
            If myResult.Success Then
                Return True
            Else
                If myResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(myResult)
                End If

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(myResult.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If
        End Function
#End Region

    End Class
End Namespace
