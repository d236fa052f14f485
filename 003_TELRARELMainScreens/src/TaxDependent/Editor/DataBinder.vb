' Loads one tax dependent record into the editor's field controls and writes the edited values
' back through the data layer. RefreshControls resets the fields on first use, calls
' LoadScreenData to fetch the record into SCREENDATA.CacheItem, then copies its values into the
' controls and fills each combo box from its lookup, with events suppressed throughout.
' Main_PreSave checks the values before Main_Save sends them all back and adopts the returned ID.
' Delete removes the current record. State is shared through _cfg.Fields and SCREENDATA, so
' RefreshControls must run before values are read, saved or deleted.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxDependent
Imports TELRAREL.Common.Helpers

Namespace TaxDependent.Editor
	Public Class DataBinder

		''' <summary>
		''' Holds the Fields, spawn parameters and flags shared with the screen; it is set once in
		''' the constructor and read by every method.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' This class only ever clears the flag, after a completed refresh or a successful save.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' With no TaxDependentID (a new dependent), the cache item is cleared so values from an
		''' earlier record are never read.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields

				If .TaxDependentID IsNot Nothing Then
					Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxDependent.Get(.TaxDependentID, Nothing)
					' A failed fetch throws. A fetch that does not return exactly one row also
					' throws, with True as the second flag to mark that case apart.
					If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
					If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True, False)
					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields

				' The Finally block restores the flag even when a ScreenDataException or a lookup
				' failure escapes partway through.
				WFSV.IsSuppressEvents = True	'turn off events
				Try

				' This runs only on the first call. It blanks every field and then takes the ID
				' from the spawn parameters, where Nothing means a new dependent. Later calls skip
				' it, so an ID set by Main_Save survives and the record is simply reloaded.
				If Not _cfg.IsInitialised Then	'set defaults for stuff if its not been set yet
					.DependentFullName = Nothing
					.HasPrevYearData = False
					.HasProformaData = False
					.IsPlaceholderSocialSecurityNo = False
					.TaxDependentID = Nothing
					.TaxReturnID = Nothing

					.BirthDateDatePicker.Value = Nothing
					.CompositeSocialSecurityNoTextBox.Value = Nothing
					.ContributionYNAnswerIDComboBox.SelectedValue = Nothing
					.EndDateDatePicker.Value = Nothing
					.FirstNameTextBox.Value = Nothing
					.FTEYNAnswerIDComboBox.SelectedValue = Nothing
					.GreenCardYNAnswerIDComboBox.SelectedValue = Nothing
					.HouseholdDaysTextBox.Value = Nothing
					.HouseholdYNAnswerIDComboBox.SelectedValue = Nothing
					.LastNameTextBox.Value = Nothing
					.MiddleNameTextBox.Value = Nothing
					.OtherRelationshipTextTextBox.Value = Nothing
					.StartDateDatePicker.Value = Nothing
					.TaxRelationshipIDComboBox.SelectedValue = Nothing
					.USCitizenYNAnswerIDComboBox.SelectedValue = Nothing

					.TaxReturnStatusID_IsFinal = False

					.TaxDependentID = _cfg.SpawnParameters.TaxDependentID

				End If

				LoadScreenData()	'if not been init'd then this will init, if it has been init'd then this will refresh data (ie from server)

				' On abort the method leaves before any control is filled, and IsDirty is left as
				' it was.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False	'turn events back on
					Exit Sub
				End If

				If .TaxDependentID IsNot Nothing Then
					.DependentFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxDependent.Fields.DEPENDENTFULLNAME, True)
					.HasPrevYearData = SCREENDATA.CacheItem.GetSingleValue(Of [Boolean])(Common.DAL.Silos.TaxDependent.Fields.HASPREVYEARDATA, True)
					.HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of [Boolean])(Common.DAL.Silos.TaxDependent.Fields.HASPROFORMADATA, True)
					.IsPlaceholderSocialSecurityNo = SCREENDATA.CacheItem.GetSingleValue(Of [Boolean])(Common.DAL.Silos.TaxDependent.Fields.ISPLACEHOLDERSOCIALSECURITYNO, True)
					' For an existing dependent, the tax return comes from the record itself.
					.TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of [Int32]?)(Common.DAL.Silos.TaxDependent.Fields.TAXRETURNID, True)
				End If
				' For a new dependent, the tax return comes from the spawn parameters, and only on
				' first use. On later refreshes the earlier value is kept. Once a save has set an
				' ID, this branch no longer applies.
				If .TaxDependentID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
				End If


				If .TaxDependentID IsNot Nothing Then
					.BirthDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.TaxDependent.Fields.BIRTHDATE, True)
				End If

				If .TaxDependentID IsNot Nothing Then
					.CompositeSocialSecurityNoTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxDependent.Fields.COMPOSITESOCIALSECURITYNO, True), Object)
				End If

				' Each YN combo box loads its own copy of the lookup. The list is bound with
				' Initialize before SelectedValue is assigned from the record, and a failed lookup
				' throws and stops the refresh.
				SCREENDATA.ContributionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.ContributionYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.ContributionYNAnswerIDComboBox_CACHEITEM, False, False)
				.ContributionYNAnswerIDComboBox.Initialize(SCREENDATA.ContributionYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

				If .TaxDependentID IsNot Nothing Then
					.ContributionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of [Int32]?)(Common.DAL.Silos.TaxDependent.Fields.CONTRIBUTIONYNANSWERID, True)
				End If

				If .TaxDependentID IsNot Nothing Then
					.EndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.TaxDependent.Fields.ENDDATE, True)
				End If

				If .TaxDependentID IsNot Nothing Then
					.FirstNameTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxDependent.Fields.FIRSTNAME, True), Object)
				End If

				SCREENDATA.FTEYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.FTEYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.FTEYNAnswerIDComboBox_CACHEITEM, False, False)
				.FTEYNAnswerIDComboBox.Initialize(SCREENDATA.FTEYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

				If .TaxDependentID IsNot Nothing Then
					.FTEYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of [Int32]?)(Common.DAL.Silos.TaxDependent.Fields.FTEYNANSWERID, True)
				End If

				SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM, False, False)
				.GreenCardYNAnswerIDComboBox.Initialize(SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

				If .TaxDependentID IsNot Nothing Then
					.GreenCardYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of [Int32]?)(Common.DAL.Silos.TaxDependent.Fields.GREENCARDYNANSWERID, True)
				End If

				If .TaxDependentID IsNot Nothing Then
					' The household day count is read as a nullable Int32 and boxed to Object for
					' the text box. Main_Save later DirectCasts it back.
					.HouseholdDaysTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.TaxDependent.Fields.HOUSEHOLDDAYS, True), Object)
				End If

				SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM, False, False)
				.HouseholdYNAnswerIDComboBox.Initialize(SCREENDATA.HouseholdYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

				If .TaxDependentID IsNot Nothing Then
					.HouseholdYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of [Int32]?)(Common.DAL.Silos.TaxDependent.Fields.HOUSEHOLDYNANSWERID, True)
				End If

				If .TaxDependentID IsNot Nothing Then
					.LastNameTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxDependent.Fields.LASTNAME, True), Object)
				End If

				If .TaxDependentID IsNot Nothing Then
					.MiddleNameTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxDependent.Fields.MIDDLENAME, True), Object)
				End If

				If .TaxDependentID IsNot Nothing Then
					.OtherRelationshipTextTextBox.Value = CType(SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxDependent.Fields.OTHERRELATIONSHIPTEXT, True), Object)
				End If

				If .TaxDependentID IsNot Nothing Then
					.StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Common.DAL.Silos.TaxDependent.Fields.STARTDATE, True)
				End If

				' The relationship list uses its own TaxRelationship lookup. Its ID and name
				' fields serve as value and display.
				SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxRelationship.Get(Nothing, True, Nothing)
				If Not SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM, False, False)
				.TaxRelationshipIDComboBox.Initialize(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Data, TaxRelationship.Fields.TAXRELATIONSHIPID, TaxRelationship.Fields.TAXRELATIONSHIPNAME)

				If .TaxDependentID IsNot Nothing Then
					.TaxRelationshipIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of [Int32]?)(Common.DAL.Silos.TaxDependent.Fields.TAXRELATIONSHIPID, True)
				End If

				SCREENDATA.USCitizenYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.USCitizenYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.USCitizenYNAnswerIDComboBox_CACHEITEM, False, False)
				.USCitizenYNAnswerIDComboBox.Initialize(SCREENDATA.USCitizenYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)

				If .TaxDependentID IsNot Nothing Then
					.USCitizenYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of [Int32]?)(Common.DAL.Silos.TaxDependent.Fields.USCITIZENYNANSWERID, True)
				End If

				If .TaxDependentID IsNot Nothing Then
					' An existing dependent carries its own finality flag in the record.
					.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxDependent.Fields.TAXRETURNSTATUSID_ISFINAL, True)
				End If

				' A new dependent takes the finality flag from its parent tax return. If there is
				' neither an ID nor a tax return, the flag keeps the False set on first use.
				If .TaxDependentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
					.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
				End If

				' IsDirty is cleared only when every step above has completed without an exception
				' or an abort.
				WFSV.IsSuppressEvents = False	'turn events back on
				Me.IsDirty = False
				Finally
					WFSV.IsSuppressEvents = False	'turn events back on
				End Try
			End With
		End Sub

		''' <summary>
		''' Only the three date pickers get a baseline here. Calling this after RefreshControls
		''' makes the loaded dates their initial values.
		''' </summary>
		Public Sub SetControlInitialValues()
			With _cfg.Fields

				.BirthDateDatePicker.InitialValue = .BirthDateDatePicker.Value
				.EndDateDatePicker.InitialValue = .EndDateDatePicker.Value
				.StartDateDatePicker.InitialValue = .StartDateDatePicker.Value

			End With
		End Sub

		''' <summary>
		''' For a new, unsaved dependent this is Nothing, because first use resets the name and no
		''' record is read.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.DependentFullName
		End Function

		''' <summary>
		''' All messages are collected so that one box shows them together, joined by line breaks.
		''' Only household days is checked, and an empty value passes. For example, with MinValue 0
		''' and a value of -1, the message ends with "(0)" and the method returns False, so the save
		''' should not proceed.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields

				Dim errors As New List(Of String)

				If .HouseholdDaysTextBox.Value IsNot Nothing AndAlso .HouseholdDaysTextBox.Value < .HouseholdDaysTextBox.MinValue Then errors.Add(String.Format("* Resident Days is less than the minimum value ({0})", .HouseholdDaysTextBox.MinValue))

				If errors.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
				End If

				Return errors.Count = 0
			End With
		End Function

		Public Function Main_Save() As Boolean
			With _cfg.Fields

				' Every field is passed positionally, including the ID, which is Nothing for a new
				' dependent. Two of the positions are passed as Nothing.
				Dim procResult As ProcResult = RENNONOR.DataLayer.TaxDependent.Save(.TaxDependentID, .TaxReturnID, CType(.FirstNameTextBox.Value, String), CType(.MiddleNameTextBox.Value, String), CType(.LastNameTextBox.Value, String), .TaxRelationshipIDComboBox.SelectedValue, CType(.OtherRelationshipTextTextBox.Value, String), .BirthDateDatePicker.Value, .USCitizenYNAnswerIDComboBox.SelectedValue, .GreenCardYNAnswerIDComboBox.SelectedValue, CType(.CompositeSocialSecurityNoTextBox.Value, String), .ContributionYNAnswerIDComboBox.SelectedValue, .FTEYNAnswerIDComboBox.SelectedValue, .HouseholdYNAnswerIDComboBox.SelectedValue, DirectCast(.HouseholdDaysTextBox.Value, Int32?), Nothing, .EndDateDatePicker.Value, .StartDateDatePicker.Value, Nothing)
				If procResult.Success Then
					' The returned value becomes the ID, so a new dependent is treated as existing
					' from then on: RefreshControls reloads it from the server and Delete targets
					' it.
					.TaxDependentID = procResult.ReturnValue
					IsDirty = False
				Else
					' Only failures that are not validation failures are logged, but the user sees
					' a message for every failure.
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
				End If
				' This is copied whether or not the save succeeded, so the caller can react to the
				' row version result in both cases.
				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
				Return procResult.Success
			End With
		End Function

		Public Function Delete() As Boolean
			With _cfg.Fields

				' This deletes whatever ID is current. Failure is handled like a failed save, and
				' IsDirty is left unchanged.
				Dim procResult As ProcResult = RENNONOR.DataLayer.TaxDependent.Delete(.TaxDependentID, Nothing, Nothing)
				If procResult.Success Then
					Return True
				Else
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
					Return False
				End If
			End With
		End Function

	End Class
End Namespace
