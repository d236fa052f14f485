' Loads one tax return's non-US employer pension row and two combo box lookup lists into the
' shared SCREENDATA cache and the screen fields, and saves edited values back through the data
' layer. Configuration.Refresh calls RefreshControls when the screen is uninitialised, dirty or
' its data invalid, and catches the ScreenDataException thrown on a failed read.
#Region " Option Statements "

Option Explicit On

#End Region

#Region " Imports "

Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers

#End Region


#Region " TaxReturn_NonUSEmployerPension.Editor "

Namespace TaxReturn_NonUSEmployerPension.Editor

	Public Class DataBinder


	#Region " Properties "


		#Region " IsDirty "

		Private _IsDirty As Boolean
		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set(ByVal value As Boolean)
				_IsDirty = value
			End Set
		End Property

		#End Region


	#End Region

		Private ReadOnly _cfg As Configuration

		Public Sub New(configuration As Configuration)
			Me._cfg = configuration
			IsDirty = False
		End Sub



	#Region " Load Screen Data "


		''' <summary>
		''' With no TaxReturnID the cache is cleared instead of read, so RefreshControls must not
		''' read SCREENDATA.CacheItem in that case.
		''' </summary>
		Private Sub LoadScreenData

			With _cfg.Fields

				If .TaxReturnID.HasValue Then

					' --- Get the main screen data ---
					Dim cacheItem = RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.Get(.TaxReturnID, Nothing)

					' A failed read and a result that is not exactly one row both throw; they
					' differ only in the second constructor flag.
					If Not cacheItem.Success Then
						Throw New ScreenDataException(cacheItem, False, False)
					End If

					If Not cacheItem.IsSingleRow Then
						Throw New ScreenDataException(cacheItem, True, False)
					End If

					SCREENDATA.CacheItem = cacheItem

				Else

					SCREENDATA.CacheItem = Nothing

				End If

			End With

		End Sub

	#End Region


	#Region " Refresh Controls "


		Public Sub RefreshControls()

			With _cfg.Fields

				WFSV.IsSuppressEvents = True
				Try

				' Only on the first refresh are the fields cleared and the ID taken from the spawn
				' parameters; later refreshes keep the current TaxReturnID, which Main_Save may
				' have replaced.
				If Not _cfg.IsInitialised Then
					.ClientID = Nothing
					.IsNotValidNationality = False
					.TaxReturnID = Nothing
					.TaxReturnStatusID_IsFinal = False
					.VersionNo = Nothing
					.NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue = Nothing
					.NonUSEmployerPensionNotesTextBox.Value = Nothing
					.NonUSEmployerPensionYNAnswerIDComboBox.SelectedValue = Nothing

					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
				End If

				LoadScreenData()

				If Me._cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If


				' Each read from the cache row is guarded by TaxReturnID because CacheItem is
				' Nothing otherwise; e.g. a first refresh spawned with no ID leaves these fields
				' at their cleared values.
				If .TaxReturnID.HasValue Then
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.CLIENTID)
				End If
				If .TaxReturnID.HasValue Then
					.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.ISNOTVALIDNATIONALITY)
				End If
				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.TAXRETURNSTATUSID_ISFINAL)
				End If
				If .TaxReturnID.HasValue Then
					.VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.VERSIONNO)
				End If

				SCREENDATA.NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.PensionContributionType.Get(Nothing, Nothing)

				If Not SCREENDATA.NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM, False, False)
				End If

				' The lookup list is bound, with ID as value and name as display text, before
				' SelectedValue is set, so the stored ID can match a loaded item.
				.NonUSEmployerPensionContributionTypeIDComboBox.Initialize(SCREENDATA.NonUSEmployerPensionContributionTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPEID, TELRAREL.Common.DAL.Silos.PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME)
				If .TaxReturnID.HasValue Then
					.NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONCONTRIBUTIONTYPEID)
				End If
				If .TaxReturnID.HasValue Then
					.NonUSEmployerPensionNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONNOTES)
				End If

				SCREENDATA.NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)

				If Not SCREENDATA.NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM, False, False)
				End If

				.NonUSEmployerPensionYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSEmployerPensionYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
				If .TaxReturnID.HasValue Then
					.NonUSEmployerPensionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONYNANSWERID)
				End If

				WFSV.IsSuppressEvents = False
				Me.IsDirty = False
				Finally
					' Runs even when a read throws, so events are never left suppressed; the
					' exception still reaches Configuration.Refresh.
					WFSV.IsSuppressEvents = False
				End Try

			End With

		End Sub

	#End Region


		Public Sub SetControlInitialValues

		End Sub


		''' <summary>
		''' Returns True only when no validation messages are collected; several messages are shown
		''' together, one per line, in a single box.
		''' </summary>
		Public Function Main_PreSave As Boolean

			With _cfg.Fields

				Dim validationErrors As New List(Of String)

				If validationErrors.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrors))
				End If

				Return (validationErrors.Count = 0)

			End With

		End Function


		Public Function Main_Save As Boolean

			With _cfg.Fields

				' TaxReturnID and the three control values are sent as they stand, including
				' Nothing for an unselected combo box.
				Dim procResult = RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.Save(.TaxReturnID, .NonUSEmployerPensionYNAnswerIDComboBox.SelectedValue, .NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue, .NonUSEmployerPensionNotesTextBox.Value, Nothing, Nothing)

				If procResult.Success Then
					' The returned value replaces TaxReturnID, so later loads read the saved
					' record by that ID.
					.TaxReturnID = procResult.ReturnValue
					Me.IsDirty = False
				Else
					' Only failures that are not validation results are logged; the user sees the
					' error message in either case.
					If procResult.IsNotValidation Then
						MainForm.LogScreenProcResultError(procResult)
					End If
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				End If

				' Copied on success and failure alike, so the configuration reflects the latest
				' save attempt.
				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

				Return procResult.Success

			End With

		End Function


	End Class

End Namespace

#End Region
