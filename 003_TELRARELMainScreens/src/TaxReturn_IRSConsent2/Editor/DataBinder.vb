' Moves data between the data layer and the consent editor's controls. RefreshControls clears the
' fields on first load and takes the TaxReturnID from the spawn parameters. It then loads the row
' through LoadScreenData into the SCREENDATA module, copies its values into Fields and fills the
' Yes/No combo. Main_PreSave reports whether saving may go ahead, and Main_Save writes the edited
' values and takes back the resulting id. IsDirty is cleared after every complete refresh and
' every successful save.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Shared

Namespace TaxReturn_IRSConsent2.Editor
Public Class DataBinder
	''' <summary>
	''' Shared editor configuration that gives access to Fields, the spawn parameters and the
	''' initialised and abort flags.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration

		IsDirty = False
	End Sub

	''' <summary>
	''' The fetch must succeed and return exactly one row, otherwise ScreenDataException is thrown;
	''' the extra True marks the row-count case. With no TaxReturnID the cached row is cleared, so
	''' later reads must check the id first.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .TaxReturnID IsNot Nothing Then
				Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_IRSConsent2.Get(.TaxReturnID)

				If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem)
				If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True)

				SCREENDATA.CacheItem = screenCacheItem
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub

	Public Sub RefreshControls()
		With _cfg.Fields

			' Value assignments below happen with events suppressed. Every exit, including one
			' through an exception thrown below, turns this off again.
			WFSV.IsSuppressEvents = True
			Try

			' Runs only before initialisation: every bound value is cleared, then the spawn
			' parameter's TaxReturnID is applied. Once initialised, the current TaxReturnID is
			' kept and simply reloaded.
			If Not _cfg.IsInitialised Then
				.ClientID = Nothing
				.TaxReturnID = Nothing
				.TaxReturnStatusID_IsFinal = False
				.VersionNo = Nothing
				.IRSConsent2DateTimeTextBox.Value = Nothing
				.IRSConsent2FirstNameTextBox.Value = Nothing
				.IRSConsent2LastNameTextBox.Value = Nothing
				.IRSConsent2YNAnswerIDComboBox.SelectedValue = Nothing
				.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
			End If

			LoadScreenData()

			' Checked after the load; when set, the controls keep whatever values they already
			' had.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' Each read is guarded by TaxReturnID because SCREENDATA.CacheItem is Nothing when
			' there is no id. In that case, on first load, the controls keep the Nothing values
			' set above.
			If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRSConsent2.Fields.ClientID, True)
			If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_IRSConsent2.Fields.TaxReturnStatusID_IsFinal, True)
			If .TaxReturnID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnStatusID_IsFinal = False
			If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRSConsent2.Fields.VersionNo, True)
			If .TaxReturnID IsNot Nothing Then .IRSConsent2DateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxReturn_IRSConsent2.Fields.IRSConsent2DateTime, True)
			If .TaxReturnID IsNot Nothing Then .IRSConsent2FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_IRSConsent2.Fields.IRSConsent2FirstName, True)
			If .TaxReturnID IsNot Nothing Then .IRSConsent2LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_IRSConsent2.Fields.IRSConsent2LastName, True)

			' The Yes/No list is fetched on every refresh, even without an id, and the combo is
			' initialised with YNAnswerID values and YNAnswerName text before the stored answer is
			' selected.
			SCREENDATA.IRSConsent2YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
			If Not SCREENDATA.IRSConsent2YNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.IRSConsent2YNAnswerIDComboBox_CACHEITEM)
			.IRSConsent2YNAnswerIDComboBox.Initialize(SCREENDATA.IRSConsent2YNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNAnswerID, YNAnswer.Fields.YNAnswerName)
			If .TaxReturnID IsNot Nothing Then .IRSConsent2YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_IRSConsent2.Fields.IRSConsent2YNAnswerID, True)

			WFSV.IsSuppressEvents = False

			' Values loaded during a refresh count as unchanged.
			IsDirty = False
			Finally
				WFSV.IsSuppressEvents = False
			End Try
		End With
	End Sub

	Public Sub SetControlInitialValues()
	End Sub

	Public Function Main_PreSave() As Boolean
		With _cfg.Fields

			Dim errorList As New List(Of String)

			If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList))
			Return errorList.Count = 0
		End With
	End Function

	''' <summary>
	''' Sends TaxReturnID, which may be Nothing, together with both names and the consent answer;
	''' the date is only displayed and is never saved.
	''' </summary>
	Public Function Main_Save() As Boolean
		With _cfg.Fields
			Dim result As ProcResult = RENNONOR.DataLayer.TaxReturn_IRSConsent2.Save(
				.TaxReturnID,
				CStr(.IRSConsent2FirstNameTextBox.Value),
				CStr(.IRSConsent2LastNameTextBox.Value),
				.IRSConsent2YNAnswerIDComboBox.SelectedValue
			)

			If Not result.Success Then
				' Every failure is shown to the user, but only failures that are not validation
				' failures are also logged.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage())
			Else
				' On success the returned value becomes TaxReturnID, so the next refresh or save
				' works on that row.
				.TaxReturnID = result.ReturnValue
				IsDirty = False
			End If

			' Copied whether the save succeeded or failed, so the configuration always reflects
			' the latest attempt.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End With
	End Function
End Class
End Namespace
