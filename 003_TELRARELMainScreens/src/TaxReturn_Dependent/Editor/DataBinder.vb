' Binds one tax return's dependent record to the editor screen. RefreshControls loads that record
' through the data layer into SCREENDATA.CacheItem, copies its values into the configuration's
' Fields and fills three yes/no combo boxes. Refresh_Grid loads the dependent list for the same
' TaxReturnID, adds hidden status columns and merges in rows held in Grid.ErrorData before
' redrawing. Main_Save writes the three combo selections back and stores the key it returns. All
' state is shared through _cfg, so TaxReturnID must be set, which RefreshControls does on its
' first run, before the grid or save can act on a record.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TaxReturn_Dependent_DAL = TELRAREL.Common.DAL.Silos.TaxReturn_Dependent
Imports YNAnswer_DAL = TELRAREL.Common.DAL.Silos.YNAnswer

Namespace TaxReturn_Dependent.Editor

	Public Class DataBinder

		''' <summary>
		''' Shared screen configuration: Fields holds the bound values and controls, and it also
		''' carries the initialised and abort-and-close state.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region " Constructors "

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#End Region

#Region " DirtyFlag Handling "

		Public Property IsDirty As Boolean = False

#End Region

#Region " Data Loading "

		''' <summary>
		''' A failed fetch or a result that is not exactly one row throws ScreenDataException, with
		''' the second flag True only for the row-count case. With no TaxReturnID the cache is
		''' cleared, so later reads must check TaxReturnID first.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .TaxReturnID IsNot Nothing Then
					Dim item As CacheItem = RENNONOR.DataLayer.TaxReturn_Dependent.Get(.TaxReturnID, Nothing)
					If Not item.Success Then Throw New ScreenDataException(item, False, False)
					If Not item.IsSingleRow Then Throw New ScreenDataException(item, True, False)
					SCREENDATA.CacheItem = item
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

#End Region

#Region " Controls Refresh "

		''' <summary>
		''' Event suppression comes first so that the field and SelectedValue assignments below do
		''' not fire change handlers. Exceptions from LoadScreenData and the combo fetches are not
		''' caught here and pass to the caller.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Suppress visual effects and event handling during changes to the data
				WFSV.IsSuppressEvents = True

				' RefreshControls only gets called twice
				' (a) Once when initialising
				' (b) The other time it's being Refreshed
				' When the screen is being initialised, the RefreshControls initialises all the data elements.
				' For this purpose, the data elements are the textboxes on the screen.
				If Not _cfg.IsInitialised Then
					' First run only: every field is reset before the parent's TaxReturnID is
					' taken from the spawn parameters.
					.ClientID = Nothing
					.HasTaxDependent = False
					.InclSpouse_IsNotNo = False
					.IsNotValidNationality = False
					.SpouseGreenCardYNAnswerID_IsNo = False
					.SpouseNationalityTypeID_IsOther = False
					.TaxReturnID = Nothing
					.TaxReturnStatusID_IsFinal = False
					.DependentYNAnswerIDComboBox.SelectedValue = Nothing
					.HOHContributionYNAnswerIDComboBox.SelectedValue = Nothing
					.SpouseDependentYNAnswerIDComboBox.SelectedValue = Nothing

					' When IsInitialised returns False, we have not yet attempted to load data
					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID ' Reference to the parent

				End If

				' Must follow the TaxReturnID assignment above, because LoadScreenData chooses
				' between fetching and clearing by that value.
				LoadScreenData()


				' Events are re-enabled before the early exit so the screen is not left with
				' handlers suppressed.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' copy the values that are being selected to the textboxes on the screen
				If .TaxReturnID IsNot Nothing Then
					' Every read is guarded by TaxReturnID because CacheItem is Nothing when no
					' record was loaded.
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturn_Dependent_DAL.Fields.CLIENTID, True)

				End If
				If .TaxReturnID IsNot Nothing Then
					.HasTaxDependent = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Dependent_DAL.Fields.HASTAXDEPENDENT, True)

				End If
				If .TaxReturnID IsNot Nothing Then
					.InclSpouse_IsNotNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Dependent_DAL.Fields.INCLSPOUSE_ISNOTNO, True)

				End If
				If .TaxReturnID IsNot Nothing Then
					.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Dependent_DAL.Fields.ISNOTVALIDNATIONALITY, True)

				End If
				If .TaxReturnID IsNot Nothing Then
					.SpouseGreenCardYNAnswerID_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Dependent_DAL.Fields.SPOUSEGREENCARDYNANSWERID_ISNO, True)

				End If
				If .TaxReturnID IsNot Nothing Then
					.SpouseNationalityTypeID_IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Dependent_DAL.Fields.SPOUSENATIONALITYTYPEID_ISOTHER, True)

				End If
				If .TaxReturnID IsNot Nothing Then
					.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxReturn_Dependent_DAL.Fields.TAXRETURNSTATUSID_ISFINAL, True)

				End If
				' Initialise Combo (for bound controls)
				SCREENDATA.DependentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				' Each combo gets its own YNAnswer fetch, and any failed fetch throws. The list is
				' loaded through Initialize before SelectedValue is set, so the stored ID has an
				' item to match.
				If Not SCREENDATA.DependentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DependentYNAnswerIDComboBox_CACHEITEM, False, False)
				.DependentYNAnswerIDComboBox.Initialize(SCREENDATA.DependentYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer_DAL.Fields.YNANSWERID, YNAnswer_DAL.Fields.YNANSWERNAME)
				If .TaxReturnID IsNot Nothing Then .DependentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturn_Dependent_DAL.Fields.DEPENDENTYNANSWERID, True)

				' Initialise Combo (for bound controls)
				SCREENDATA.HOHContributionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.HOHContributionYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.HOHContributionYNAnswerIDComboBox_CACHEITEM, False, False)
				.HOHContributionYNAnswerIDComboBox.Initialize(SCREENDATA.HOHContributionYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer_DAL.Fields.YNANSWERID, YNAnswer_DAL.Fields.YNANSWERNAME)
				If .TaxReturnID IsNot Nothing Then .HOHContributionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturn_Dependent_DAL.Fields.HOHCONTRIBUTIONYNANSWERID, True)

				' Initialise Combo (for bound controls)
				SCREENDATA.SpouseDependentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.SpouseDependentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseDependentYNAnswerIDComboBox_CACHEITEM, False, False)
				.SpouseDependentYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseDependentYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer_DAL.Fields.YNANSWERID, YNAnswer_DAL.Fields.YNANSWERNAME)
				If .TaxReturnID IsNot Nothing Then .SpouseDependentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxReturn_Dependent_DAL.Fields.SPOUSEDEPENDENTYNANSWERID, True)


				WFSV.IsSuppressEvents = False
				' The values were just loaded from the store, so nothing on the screen is unsaved
				' yet.
				IsDirty = False

			End With
		End Sub

#End Region

#Region " Control Initial Values "

		''' <summary>
		''' Kept empty because every value on this screen is set by RefreshControls.
		''' </summary>
		Public Sub SetControlInitialValues()
			' No single data elements on this screen
		End Sub

#End Region

#Region " Grid "

		''' <summary>
		''' Unlike RefreshControls, this method catches its own errors, turns them into
		''' abort-and-close through _cfg, and in the Finally block reports a critical error whenever
		''' the abort flag is set, including one set earlier.
		''' </summary>
		Public Sub Refresh_Grid()
			With _cfg.Fields
				Try
					If .TaxReturnID IsNot Nothing Then
						Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxDependent_List.Get(.TaxReturnID)
						If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
						.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Allow
						Dim t As DataTable = Grid_DATA.CacheItem.Data
						' Add extra hidden Column for "* Valid" flag, where False means row is in error
						t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						' Add extra hidden Column for "Is Deleted" flag
						t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) ' DefaultValue = False
						' Add extra hidden Column for "Has Changed" flag
						t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) ' DefaultValue = False
						' Add extra hidden Columns for the Error Flag and Message displayed by the Button column
						t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						' With these defaults, freshly loaded rows count as valid, not deleted,
						' unchanged and without an error.
						t.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						' Error rows are merged by TaxDependentID. A key that matches overwrites
						' the first matching row, a key of Nothing is inserted as a new row, and a
						' key with no match is collected for a message. ItemArray copying assumes
						' ErrorData has the same columns in the same order as t, including the
						' five added above.
						If .Grid.ErrorData IsNot Nothing Then
							Dim skippedRows As New List(Of String)
							For Each erow As DataRow In .Grid.ErrorData.Rows
								Dim RoutingKeyValue As Integer? = erow.Field(Of Integer?)(Fields.Grid_Columns.TaxDependentID.ColumnName)
								If RoutingKeyValue IsNot Nothing Then
									Dim MatchingRows = From row As DataRow In t.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxDependentID.ColumnName) = RoutingKeyValue
									If Not MatchingRows.Any Then
										' Row either doesn't exist, or the key column value has been changed, so we can't display an error on this row
										Dim errorText As String = erow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' The error text is expected to contain an asterisk; only
										' the part from the first one onward is kept. Key 42 gives
										' the key column's name, then ": 42", a line break and
										' that text.
										skippedRows.Add($"{Fields.Grid_Columns.TaxDependentID.ColumnName}: {RoutingKeyValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
										Continue For
									Else
										MatchingRows(0).ItemArray = erow.ItemArray ' should always be 1 match, so copy first
									End If
								Else
									Dim nrow As DataRow = t.NewRow()
									nrow.ItemArray = erow.ItemArray
									' Rows without a key have not been saved yet, and they are
									' placed at the top of the grid.
									t.Rows.InsertAt(nrow, 0)
								End If
							Next
							If skippedRows.Count > 0 Then
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, skippedRows.ToArray)}", False)
							End If
							' The error button is shown only when at least one error row landed on
							' the grid. For example, 3 error rows with 1 skipped gives 3 > 1, so
							' it is shown; 2 rows with both skipped conceals it.
							If .Grid.ErrorData.Rows.Count > skippedRows.Count Then
								Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Allow
							Else
								Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Conceal
							End If
							.Grid.IsDirty = True ' rows still in error state so set dirty flag, so unsaved changes prompt
						Else
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Conceal
							.Grid.IsDirty = False
						End If
						' Cleared after the merge so that the next refresh does not apply the same
						' errors again.
						.Grid.ErrorData = Nothing
						.Grid.RefreshGrid(t, Nothing)
						.Grid.ControlPermissions.DesignPermissionType = PermissionType.Allow
					Else
						' With no parent record there is nothing to list, so the grid is hidden.
						.Grid.ControlPermissions.DesignPermissionType = PermissionType.Conceal
					End If
					' Applies whichever design permission was chosen above.
					.Grid.ControlPermissions.ApplyPermissionType()
				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
				End Try
			End With
		End Sub

#End Region

#Region " Save/Load "

		''' <summary>
		''' No check adds to valFalsePositive, so the function returns True. Any message added would
		''' be shown in one box, joined by line breaks, and would make it return False.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				' false positive error message prevention
				' Simply report a single error message, leaving commented any False Positive validation.   
				Dim valFalsePositive As New List(Of String)

				If valFalsePositive.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbCrLf, valFalsePositive), False)
				End If

				Return valFalsePositive.Count = 0

			End With

		End Function

		''' <summary>
		''' Saves the three selected answers against TaxReturnID. On success the returned value
		''' becomes the new TaxReturnID and IsDirty is cleared.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields

				Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn_Dependent.Save(.TaxReturnID, .DependentYNAnswerIDComboBox.SelectedValue, .HOHContributionYNAnswerIDComboBox.SelectedValue, .SpouseDependentYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

				If procResult.Success Then

					.TaxReturnID = procResult.ReturnValue
					IsDirty = False

				Else

					' Only non-validation failures are logged, but the user sees the message in
					' every failure case.
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)

				End If

				' Copied whether or not the save succeeded, so _cfg always reflects the latest
				' attempt.
				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

				Return procResult.Success

			End With

		End Function

#End Region

	End Class

End Namespace
