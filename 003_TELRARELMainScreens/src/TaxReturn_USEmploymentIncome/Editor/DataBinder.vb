' Loads one US employment income tax return into the editor's fields and combos, shows its
' employment stock option rows in a grid, and saves the combo answers back through the RENNONOR
' data layer. RefreshControls blanks the fields on first use, calls LoadScreenData to cache the
' return's single row in SCREENDATA.CacheItem, then copies columns into the fields and fills three
' yes/no combos. Refresh_Grid loads the stock option list for the same TaxReturnID and merges any
' rows held in the grid's ErrorData back in. Main_PreSave reports whether validation passed, and
' Main_Save writes the combo selections and takes back the returned TaxReturnID. All state is
' shared through the Configuration's Fields.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms

Namespace TaxReturn_USEmploymentIncome.Editor

	''' <summary>
	''' Class DataBinder
	''' </summary>
	Public Class DataBinder

		#Region " Members "

			''' <summary>
			''' Every method reads and writes its Fields, and its abort flag decides whether
			''' RefreshControls stops early and whether Refresh_Grid reports a critical error.
			''' </summary>
			Private ReadOnly _cfg As Configuration
            ''' <summary>
            ''' Set False by the constructor, at the end of RefreshControls and after a successful
            ''' Main_Save; nothing in this class sets it True.
            ''' </summary>
            Public Property IsDirty As Boolean = False

        #End Region
		
		#Region " Constructors "

		''' <summary>
		''' Keeps the configuration for all later calls and starts clean.
		''' </summary>
		Public Sub New(configuration As Configuration)

			_cfg = configuration
			IsDirty = False

		End Sub

		#End Region
		
		#Region " LoadScreenData "

			''' <summary>
			''' Fetches the return's row only when TaxReturnID has a value; otherwise it sets
			''' CacheItem to Nothing, so RefreshControls must not read it. A failed fetch throws
			''' ScreenDataException with False, and a result that is not a single row throws it with
			''' True.
			''' </summary>
			Private Sub LoadScreenData()

				'********************************************************
				'File: C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.Editor\DataBinder.vb
				'Supporting SQL Resource: C:\ProjectsSVN\TELRAREL\TELRAREL.DAL.SQL\Scripts\Gen\Silos\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.sql
				'Template: ScreenEditor.vb.vmhtml
				'********************************************************

                With _cfg.Fields

					'****** Combos ******

					'****** Main Data ******
					If .TaxReturnID.HasValue
						Dim screenCacheItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.Get(.TaxReturnID)
						If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem, False)
						If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True)
						SCREENDATA.CacheItem = screenCacheItem
					Else
						SCREENDATA.CacheItem = Nothing
					End If

				End With

			End Sub

		#End Region

		#Region " RefreshControls "

			''' <summary>
			''' Order matters: suppress events, blank fields on first use, load the row, copy values
			''' into fields and combos, then re-enable events and clear IsDirty.
			''' </summary>
			Public Sub RefreshControls()

				With _cfg.Fields

					' Suppression is set before any field or combo changes and is reset on both
					' exit paths, the early abort exit and the normal end.
					WFSV.IsSuppressEvents = True

					'********************************************************
					'File: C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.Editor\DataBinder.vb
					'Supporting SQL Resource: C:\ProjectsSVN\TELRAREL\TELRAREL.DAL.SQL\Scripts\Gen\Silos\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.sql
					'Template: ScreenEditor.vb.vmhtml
					'********************************************************

					'blank working variables

					If Not _cfg.IsInitialised Then

                        ' Runs only before the configuration is initialised, so a later refresh
                        ' keeps the current TaxReturnID, such as one set by Main_Save, instead of
                        ' reverting to the spawn parameter.
                        .ClientID = Nothing
                        .HasTaxEmploymentStockOption_US = False
                        .IsNotValidNationality = False
                        .TaxReturnID = Nothing
                        .TaxReturnStatusID_IsFinal = False
                        .VersionNo = Nothing

                        '****** Combos ******
                        .USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = Nothing
                        .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = Nothing
                        .USEmploymentYNAnswerIDComboBox.SelectedValue = Nothing

                        ' Must be set before LoadScreenData, which reads TaxReturnID to decide
                        ' whether to fetch.
                        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                    End If

                    LoadScreenData()

                    ' Leaves before any CacheItem read, putting event suppression back first.
                    If _cfg.IsAbortAndClose Then

						WFSV.IsSuppressEvents = False
						Exit Sub

					End If

					'****** Combos ******

					'****** Other Controls ******
                    If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.CLIENTID)
                    ' Each value is read from the cached row only when TaxReturnID has a value,
                    ' since CacheItem is Nothing otherwise.
                    If .TaxReturnID.HasValue Then .HasTaxEmploymentStockOption_US = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USEmploymentIncome.Fields.HASTAXEMPLOYMENTSTOCKOPTION_US)
                    ' With no return on a first refresh the flag stays at its default False.
                    If Not .TaxReturnID.HasValue AndAlso Not _cfg.IsInitialised Then
                        .HasTaxEmploymentStockOption_US = False
                    End If
                    If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USEmploymentIncome.Fields.ISNOTVALIDNATIONALITY)
                    If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USEmploymentIncome.Fields.TAXRETURNSTATUSID_ISFINAL)
                    If .TaxReturnID.HasValue Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.VERSIONNO)

                    ' Each combo gets its own YNAnswer fetch with the same arguments; a failed
                    ' fetch throws before the combo is touched. Initialize binds YNANSWERID as
                    ' value and YNANSWERNAME as text, and the stored answer is selected only when
                    ' a return exists.
                    SCREENDATA.USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                    If Not SCREENDATA.USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM, False)
                    .USEmploymentStockOptionFileYNAnswerIDComboBox.Initialize(SCREENDATA.USEmploymentStockOptionFileYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxReturnID.HasValue Then .USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONFILEYNANSWERID)
                    SCREENDATA.USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                    If Not SCREENDATA.USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM, False)
                    .USEmploymentStockOptionYNAnswerIDComboBox.Initialize(SCREENDATA.USEmploymentStockOptionYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxReturnID.HasValue Then .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONYNANSWERID)
                    SCREENDATA.USEmploymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                    If Not SCREENDATA.USEmploymentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USEmploymentYNAnswerIDComboBox_CACHEITEM, False)
                    .USEmploymentYNAnswerIDComboBox.Initialize(SCREENDATA.USEmploymentYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxReturnID.HasValue Then .USEmploymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTYNANSWERID)

                    ' Done last, so values loaded above leave the editor marked clean.
                    WFSV.IsSuppressEvents = False
                    IsDirty = False

                End With

            End Sub

        #End Region

		#Region " SetControlInitialValues "

		Public Sub SetControlInitialValues()

			With _cfg.Fields

				'Add any test data and initialisation here e.g. combo default values

			End With

		End Sub

		#End Region

		#Region " Refresh_Grid "

        ''' <summary>
        ''' Exceptions are not rethrown; both Catch blocks flag abort on the configuration, and the
        ''' Finally block, which also runs after Exit Sub, then reports the critical error.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields
                Try

                    'Refresh grid method that calls the grid object Refresh method
                    'The method will also add additional columns as required by the grid
                    'The Refresh method will override any defined columns defined on the grid in the designer, so don't add your column definitions in the designer.

                    If .TaxReturnID.HasValue Then

                        'This if condition is used just to enabled the grid before any lookup data and columns are defined

                        'Load data
                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxEmploymentStockOption_USList.Get(.TaxReturnID)
                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

                        ' Runtime permission is enabled before the design permission set below,
                        ' and both are applied together at the end.
                        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                        Dim ds = Grid_DATA.CacheItem.Data

                        ' Each fetched row starts valid, not deleted, unchanged, without error and
                        ' with empty error text.
                        ds.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        ds.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        ds.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        ds.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        ds.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' Error rows are merged back: a row with no ID is an unsaved new row and
                        ' goes to the top; a row whose ID is present overwrites the first matching
                        ' row; an ID no longer present is collected for a message. Example: three
                        ' error rows, one new, one matching, one missing, give one inserted row,
                        ' one overwritten row and one message line.
                        If .Grid.ErrorData IsNot Nothing Then
                            Dim errorRowNotFoundMessageList As New List(Of String)
                            For Each errorRow As DataRow In .Grid.ErrorData.Rows
                                Dim errorRowID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TaxEmploymentStockOptionID.ColumnName)
                                If errorRowID Is Nothing Then
                                    Dim rowMatchingNewRowInErrorData As DataRow = ds.NewRow()
                                    ' Copying ItemArray needs ErrorData to have the same columns
                                    ' in the same order as ds, including the five added above.
                                    rowMatchingNewRowInErrorData.ItemArray = errorRow.ItemArray
                                    ds.Rows.InsertAt(rowMatchingNewRowInErrorData, 0)
                                Else
                                    Dim rowsInGridContainingRowID = From row As DataRow In ds.Rows
                                                                Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxEmploymentStockOptionID.ColumnName) = errorRowID
                                                                Select row

                                    If rowsInGridContainingRowID.Any() = False Then
                                        Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Each line pairs the ID with the error text from its
                                        ' first asterisk onward.
                                        errorRowNotFoundMessageList.Add($"{Fields.Grid_Columns.TaxEmploymentStockOptionID.ColumnName}: {errorRowID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                                    Else
                                        'pick first item in gridRow that matched, still displaying error to user
                                        Dim rowMatchingIDinGrid As DataRow = rowsInGridContainingRowID(0)
                                        ds.Rows(ds.Rows.IndexOf(rowMatchingIDinGrid)).ItemArray = errorRow.ItemArray
                                    End If

                                End If
                            Next
                            ' Missing rows are reported together in one message after the loop,
                            ' not one box per row.
                            If errorRowNotFoundMessageList.Count > 0 Then
                                MessageBoxHelper.ShowOK(
									$"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorRowNotFoundMessageList.ToArray())}", False)
                            End If

                            ' The error button is enabled only when some error row landed on the
                            ' grid; in the example, 3 error rows against 1 missing leaves 2 shown,
                            ' so it is enabled.
                            If .Grid.ErrorData.Rows.Count > errorRowNotFoundMessageList.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            End If

                            ' Restored error rows hold unsaved edits, so the grid is marked dirty;
                            ' with no error data it is clean.
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            .Grid.IsDirty = False
                        End If

                        ' Cleared before refreshing, so a later refresh does not merge the same
                        ' errors again.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(ds)
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                    Else

                        ' With no TaxReturnID there is no list to load, so the grid is disabled
                        ' and left as it is.
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Disabled

                    End If

                    ' Applied in both branches so the permission set above takes effect.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                    Exit Sub
                Finally

                    'post grid refresh processing
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

                End Try
            End With

        End Sub

		#End Region

		#Region " Main_PreSave "

			''' <summary>
			''' Returns True only when no validation message was added, showing all messages in one
			''' box joined by line breaks.
			''' </summary>
			Public Function Main_PreSave() As Boolean

				With _cfg.Fields

					Dim validationMessages As New List(Of String)

					'********************************************************
					'File: C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.Editor\DataBinder.vb
					'Supporting SQL Resource: C:\ProjectsSVN\TELRAREL\TELRAREL.DAL.SQL\Scripts\Gen\Silos\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.sql
					'********************************************************

					'Add your validation here e.g. customer number must be > 1

					If validationMessages.Count > 0 Then
						MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)
					End If

					Return validationMessages.Count = 0

				End With

			End Function

		#End Region

		#Region " Main_Save "

		''' <summary>
		''' Saves the three combo selections for the current TaxReturnID and returns the procedure's
		''' success.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields

				Dim procResultTr As Framework.ProcResult

				'********************************************************
				'File: C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.Editor\DataBinder.vb
				'Supporting SQL Resource: C:\ProjectsSVN\TELRAREL\TELRAREL.DAL.SQL\Scripts\Gen\Silos\TaxReturn_USEmploymentIncome\TaxReturn_USEmploymentIncome.sql
				'Template: ScreenEditor.vb.vmhtml
				'********************************************************

				procResultTr = RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.Save(.TaxReturnID, .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue, .USEmploymentYNAnswerIDComboBox.SelectedValue, Nothing, .USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue, Nothing)

				If procResultTr.Success Then
					' The returned value becomes TaxReturnID, so after saving a new return the
					' next refresh loads it by ID.
					.TaxReturnID = procResultTr.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but every failure shows the user
					' its message.
					If procResultTr.IsNotValidation Then MainForm.LogScreenProcResultError(procResultTr)
					MessageBoxHelper.ShowOK(procResultTr.UserErrorMessage())
				End If

				' Copied on success and failure alike so the configuration reflects the latest
				' save.
				_cfg.HasRowVersionValidation = procResultTr.HasRowVersionValidation
				Return procResultTr.Success

			End With

		End Function

		#End Region

	End Class

End Namespace
