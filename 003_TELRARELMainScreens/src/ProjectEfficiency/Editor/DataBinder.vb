' Loads one project efficiency record into the editor's controls and saves edits back.
' RefreshControls calls LoadScreenData, which puts the fetched cache item in the shared SCREENDATA
' module, then copies each column into the controls held by the configuration's Fields.
' Main_PreSave checks the override hours and reports whether saving may go ahead. Main_Save sends
' the override hours and notes and keeps the ID it gets back. IsDirty is cleared after a refresh
' and after a successful save.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports ControlCollection = RalnoRo.WinForms.Controls.ControlCollection

Namespace ProjectEfficiency.Editor
Public Class DataBinder
	Private ReadOnly _cfg As Configuration

	Public Property IsDirty() As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

#Region "Query statements"

	''' <summary>
	''' Throws ScreenDataException when the fetch fails or does not return exactly one row. With no
	''' ID, the shared cache item is cleared, so nothing is read for a record without an ID.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .ProjectEfficiencyID.HasValue Then
				Dim item As CacheItem = RENNONOR.DataLayer.ProjectEfficiency.Get(.ProjectEfficiencyID)
				If Not item.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(item, False)
				If Not item.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(item)
				SCREENDATA.CacheItem = item
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub

#End Region

	Public Sub RefreshControls()
		With _cfg.Fields
			' Events stay suppressed while values are written. The catch, abort and normal paths
			' each turn suppression back off.
			Settings.IsSuppressEvents = True

			' On first load every control is blanked and the ID is taken from the spawn
			' parameters. A later refresh keeps the current ID, such as one set by Main_Save.
			If Not _cfg.IsInitialised Then
				.ProjectEfficiencyID = Nothing
				.TeamMemberUserDisplayName = Nothing

				.EfficiencyHoursTextBox.Value = Nothing

				.NotesTextBox.Value = Nothing

				.OverrideEfficiencyHoursTextBox.Value = Nothing

				.ProjectComplexityNameTextBox.Value = Nothing

				.ProjectFullNameTextBox.Value = Nothing

				.TeamRoleNameTextBox.Value = Nothing

				.ProjectEfficiencyID = _cfg.SpawnParameters.ProjectEfficiencyID
			End If

			' Events are turned back on before rethrowing, and the caller still sees the load
			' failure.
			Try
				LoadScreenData()
			Catch
				Settings.IsSuppressEvents = False
				Throw
			End Try

			If _cfg.IsAbortAndClose Then
				Settings.IsSuppressEvents = False
				Exit Sub
			End If

			' Each copy is guarded by the ID, so without one the controls keep the blank values
			' set above.
			If .ProjectEfficiencyID.HasValue Then .TeamMemberUserDisplayName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ProjectEfficiency.Fields.TEAMMEMBERUSERDISPLAYNAME, True)

			If .ProjectEfficiencyID.HasValue Then .EfficiencyHoursTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.ProjectEfficiency.Fields.EFFICIENCYHOURS, True)

			If .ProjectEfficiencyID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ProjectEfficiency.Fields.NOTES, True)

			If .ProjectEfficiencyID.HasValue Then .OverrideEfficiencyHoursTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.ProjectEfficiency.Fields.OVERRIDEEFFICIENCYHOURS, True)

			If .ProjectEfficiencyID.HasValue Then .ProjectComplexityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ProjectEfficiency.Fields.PROJECTCOMPLEXITYNAME, True)

			If .ProjectEfficiencyID.HasValue Then .ProjectFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ProjectEfficiency.Fields.PROJECTFULLNAME, True)

			If .ProjectEfficiencyID.HasValue Then .TeamRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.ProjectEfficiency.Fields.TEAMROLENAME, True)

			Settings.IsSuppressEvents = False

			' Freshly loaded values count as unchanged.
			IsDirty = False
		End With
	End Sub

	Public Sub SetControlInitialValues()

	End Sub

	''' <summary>
	''' Returns the display name read in RefreshControls, which is Nothing until a record with an ID
	''' has loaded.
	''' </summary>
	Public Function GetScreenSubTitle() As String
		With _cfg.Fields
			Dim result As String = .TeamMemberUserDisplayName
			Return result
		End With
	End Function

	Public Function Main_PreSave() As Boolean

		With _cfg.Fields
			Dim validationMessages As New List(Of String)

			' A value of Nothing is skipped. With MinValue 0 from Fields, a value of -1 adds "*
			' Override Efficiency Hours is less than the minimum value (0)" and the method returns
			' False. This is the only rule checked here.
			If .OverrideEfficiencyHoursTextBox.Value IsNot Nothing AndAlso .OverrideEfficiencyHoursTextBox.Value < .OverrideEfficiencyHoursTextBox.MinValue Then validationMessages.Add(String.Format("* Override Efficiency Hours is less than the minimum value ({0})", .OverrideEfficiencyHoursTextBox.MinValue))

			If validationMessages.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages))
			End If
			Return validationMessages.Count = 0
		End With
	End Function

	Public Function Main_Save() As Boolean
		With _cfg.Fields
			' Standard efficiency hours are not sent, and RowVersion is always passed as Nothing.
			Dim result As ProcResult = RENNONOR.DataLayer.ProjectEfficiency.Save(
				.OverrideEfficiencyHoursTextBox.Value,
				.ProjectEfficiencyID,
				Notes:=.NotesTextBox.Value,
				RowVersion:=Nothing)

			If result.Success Then
				' Storing the returned ID makes the next save target the same record.
				.ProjectEfficiencyID = result.ReturnValue
				IsDirty = False
			Else
				' Validation failures are shown but not logged. Other failures are both logged and
				' shown.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If
			' Copied on both success and failure.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End With
	End Function

End Class

End Namespace
