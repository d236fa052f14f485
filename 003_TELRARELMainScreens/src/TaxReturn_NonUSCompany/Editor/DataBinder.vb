' Binds a non-US-company tax return screen to its data. RefreshControls loads the return's single
' row into SCREENDATA.CacheItem through LoadScreenData, fills each lookup combo box and copies the
' stored values into the fields. Refresh_Grid loads the return's tax-company list and merges in
' any error rows kept on the grid. Main_PreSave and Main_Save check and then persist the edited
' values. The members share state through _cfg.Fields, the SCREENDATA and Grid_DATA caches and the
' IsDirty flag; Refresh_Grid depends on TaxReturnID, which RefreshControls takes from the spawn
' parameters on the first refresh.
Option Explicit On
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSCompany.Editor


    Public Class DataBinder
        ''' <summary>
        ''' Screen configuration given at construction; every method reaches the field controls, the
        ''' spawn parameters and the abort-and-close state through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        '-- Dirty Flag
        Public Property IsDirty As Boolean = False


        ''' <summary>
        ''' Only stores the configuration; nothing is loaded until RefreshControls runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub


        ''' <summary>
        ''' Fetches the return's row into SCREENDATA.CacheItem and throws ScreenDataException on a
        ''' failed fetch. It also throws when the result is not exactly one row, and the second
        ''' constructor flag marks that row-count case. With no TaxReturnID the cache is set to
        ''' Nothing, so every later read of it must sit behind the same TaxReturnID check, as
        ''' RefreshControls does.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                '-- TaxReturn_NonUSCompany
                If .TaxReturnID IsNot Nothing Then
                    Dim screenCacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSCompany.Get(.TaxReturnID, Nothing)
                    If Not screenCacheItem.Success Then Throw New Structures.ScreenDataException(screenCacheItem, False, False)
                    ' The single-row check is what lets the GetSingleValue calls in
                    ' RefreshControls read one definite row.
                    If Not screenCacheItem.IsSingleRow Then Throw New Structures.ScreenDataException(screenCacheItem, True, False)
                    SCREENDATA.CacheItem = screenCacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Repopulates every control from the database. The first refresh clears all values and
        ''' adopts the spawn parameters' TaxReturnID. Later refreshes keep the current TaxReturnID,
        ''' so after Main_Save assigns a new ID the screen reloads that return.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields

                ' Events stay suppressed while values are set from code; both the abort exit and
                ' the normal end turn suppression off again.
                WFSV.IsSuppressEvents = True

                ' Until the configuration is initialised, the fields hold no trustworthy values,
                ' so they are all cleared before the spawn ID is applied.
                If Not _cfg.IsInitialised Then

                    .ClientID = Nothing
                    .HasTaxCompany = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing

                    .NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue = Nothing
                    .NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue = Nothing
                    .NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    .NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    .NonUSCompanyFamilyPercentIDComboBox.SelectedValue = Nothing
                    .NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue = Nothing
                    .NonUSCompanyNotesTextBox.Value = Nothing
                    .NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = Nothing
                    .NonUSCompanyYNAnswerIDComboBox.SelectedValue = Nothing

                    ' Assigned after the clearing block so the cleared TaxReturnID above does not
                    ' overwrite it; LoadScreenData reads this value next.
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                End If

                LoadScreenData()

                ' When the configuration is flagged to abort, no controls are touched; suppression
                ' is lifted first so the flag is not left on.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                '-- TaxReturn_NonUSCompany
                If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.CLIENTID, True)
                ' Each scalar is read only when a return exists, matching the Nothing cache that
                ' LoadScreenData leaves otherwise. ClientID and VersionNo are nullable integers
                ' and the flags are Booleans.
                If .TaxReturnID IsNot Nothing Then .HasTaxCompany = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSCompany.Fields.HASTAXCOMPANY, True)
                If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSCompany.Fields.ISNOTVALIDNATIONALITY, True)
                If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_NonUSCompany.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.VERSIONNO, True)

                ' Each combo follows the same pattern: fetch its lookup list, throw on failure,
                ' bind the ID and name columns, then select the stored ID. The list is bound
                ' before the selection is set, so the stored ID has items to match.
                SCREENDATA.NonUSCompany10PercentYNAnswerIDComboBox_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.NonUSCompany10PercentYNAnswerIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompany10PercentYNAnswerIDComboBox_CacheItem, False, False)
                .NonUSCompany10PercentYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCompany10PercentYNAnswerIDComboBox_CacheItem.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANY10PERCENTYNANSWERID, True)

                SCREENDATA.NonUSCompany50PercentYNAnswerIDComboBox_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.NonUSCompany50PercentYNAnswerIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompany50PercentYNAnswerIDComboBox_CacheItem, False, False)
                .NonUSCompany50PercentYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCompany50PercentYNAnswerIDComboBox_CacheItem.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANY50PERCENTYNANSWERID, True)

                SCREENDATA.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CacheItem, False, False)
                .NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_CacheItem.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYACQUIREDTHISYEARYNANSWERID, True)

                SCREENDATA.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CacheItem, False, False)
                .NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_CacheItem.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID, True)

                ' The family percent combo uses its own lookup, bound on PERCENTID and PERCENTNAME
                ' instead of the yes/no answer columns.
                SCREENDATA.NonUSCompanyFamilyPercentIDComboBox_CacheItem = RENNONOR.DataLayer.CompanyFamilyPercent.Get(Nothing, Nothing)
                If Not SCREENDATA.NonUSCompanyFamilyPercentIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompanyFamilyPercentIDComboBox_CacheItem, False, False)
                .NonUSCompanyFamilyPercentIDComboBox.Initialize(SCREENDATA.NonUSCompanyFamilyPercentIDComboBox_CacheItem.Data, Silos.CompanyFamilyPercent.Fields.PERCENTID, Silos.CompanyFamilyPercent.Fields.PERCENTNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompanyFamilyPercentIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYPERCENTID, True)

                SCREENDATA.NonUSCompanyFamilyYNAnswerIDComboBox_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.NonUSCompanyFamilyYNAnswerIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompanyFamilyYNAnswerIDComboBox_CacheItem, False, False)
                .NonUSCompanyFamilyYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCompanyFamilyYNAnswerIDComboBox_CacheItem.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYFAMILYYNANSWERID, True)

                ' The notes field has no lookup list, so only its value is loaded.
                If .TaxReturnID IsNot Nothing Then .NonUSCompanyNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYNOTES, True)

                ' Its first and third arguments to YNAnswer.Get differ from those of the other
                ' yes/no combos, so this list is fetched under its own settings rather than
                ' shared.
                SCREENDATA.NonUSCompanyQuestionnaireYNAnswerIDComboBox_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(True, Nothing, False, Nothing)
                If Not SCREENDATA.NonUSCompanyQuestionnaireYNAnswerIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompanyQuestionnaireYNAnswerIDComboBox_CacheItem, False, False)
                .NonUSCompanyQuestionnaireYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCompanyQuestionnaireYNAnswerIDComboBox_CacheItem.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYQUESTIONNAIREYNANSWERID, True)

                SCREENDATA.NonUSCompanyYNAnswerIDComboBox_CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.NonUSCompanyYNAnswerIDComboBox_CacheItem.Success Then Throw New Structures.ScreenDataException(SCREENDATA.NonUSCompanyYNAnswerIDComboBox_CacheItem, False, False)
                .NonUSCompanyYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSCompanyYNAnswerIDComboBox_CacheItem.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .NonUSCompanyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_NonUSCompany.Fields.NONUSCOMPANYYNANSWERID, True)

                ' Events are turned back on only after every control holds its loaded value.
                WFSV.IsSuppressEvents = False

                ' Cleared last, so values set during loading do not count as user edits.
                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Loads the tax-company list for the current return and adds five bookkeeping columns. It
        ''' then merges rows from Grid.ErrorData into the table and hands it to the grid. Any
        ''' exception becomes abort-and-close, and the Finally reports a critical screen error
        ''' whenever that flag is set, including one set before this call.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try
                    If .TaxReturnID IsNot Nothing Then

                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxCompany_List.Get(.TaxReturnID)
                        If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                        ' The runtime permission is set to ReadWrite only once the list has
                        ' loaded.
                        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

                        Dim dtGrid = Grid_DATA.CacheItem.Data
                        ' With these defaults, loaded rows start valid, not deleted, unchanged and
                        ' error-free. The columns must exist before error rows are copied in,
                        ' because ItemArray copies values by position. Error rows are therefore
                        ' expected in the same column order as this extended table.
                        dtGrid.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})             '-- Valid   = True by default
                        dtGrid.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})           '-- Deleted = False by default
                        dtGrid.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})          '-- Changed = False by default
                        dtGrid.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})           '-- Error flag = False by default
                        dtGrid.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})               '-- Error text = Blank by default

                        If .Grid.ErrorData IsNot Nothing Then

                            ' Collects one message entry for each error row whose grid row is
                            ' gone; they are shown together after the loop.
                            Dim listOfRowsNoLongerPresentOnTheGrid As New List(Of String)

                            For Each row As DataRow In .Grid.ErrorData.Rows
                                ' Rows are matched by TaxCompanyID. A Nothing ID marks a row that
                                ' has no stored record, and it is inserted rather than matched.
                                Dim taxCompanyID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.TaxCompanyID.ColumnName)
                                If taxCompanyID IsNot Nothing Then
                                    ' A comparison involving Nothing does not yield True in VB, so
                                    ' grid rows with a null TaxCompanyID never match here.
                                    Dim existingRows = dtGrid.Rows.Cast(Of DataRow)().
                                            Where(Function(existing) existing.Field(Of Integer?)(Fields.Grid_Columns.TaxCompanyID.ColumnName) = taxCompanyID).
                                            Select(Function(existing) existing)
                                    If Not existingRows.Any Then
                                        '-- The related grid row no longer exists (may have been updated or deleted by another user before the save) so the Grid_ErrorData row error text is added to MessageBoxHelper below
                                        Dim errorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Each entry gives the ID column's name and the ID, then
                                        ' the error text from its first '*' onward. For example,
                                        ' ID 42 with text "Row * Name required" yields the name
                                        ' and ": 42" on one line and "* Name required" on the
                                        ' next.
                                        listOfRowsNoLongerPresentOnTheGrid.Add($"{Fields.Grid_Columns.TaxCompanyID.ColumnName}: {taxCompanyID}{ControlChars.NewLine}{errorText.Substring(errorText.IndexOf("*"c)) & ControlChars.NewLine}")
                                    Else
                                        '-- Grid_ErrorData row error text is added to the related grid row and will be shown on the grid as an error
                                        dtGrid.Rows(dtGrid.Rows.IndexOf(existingRows(0))).ItemArray = row.ItemArray
                                    End If
                                Else
                                    '-- There is no corresponding grid row so the Grid_ErrorData is a new record row error text that will be shown on the grid with all its associated error data
                                    Dim drGrid As DataRow = dtGrid.NewRow
                                    ' Copies the whole error row, including its error flag and
                                    ' text, into a new grid row.
                                    drGrid.ItemArray = row.ItemArray
                                    ' Each new row goes to position 0, so error rows without an ID
                                    ' end up at the top in reverse order. For example, A then B
                                    ' appears as B, A.
                                    dtGrid.Rows.InsertAt(drGrid, 0)
                                End If
                            Next row

                            If listOfRowsNoLongerPresentOnTheGrid.Count > 0 Then
                                ' All unmatched rows are reported in one message, so the user is
                                ' not prompted once per row.
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine & ControlChars.NewLine}Rows affected:{ControlChars.NewLine & ControlChars.NewLine}{String.Join(ControlChars.NewLine, listOfRowsNoLongerPresentOnTheGrid.ToArray)}", False)
                            End If

                            ' The error button column is shown, read-only, when at least one error
                            ' row landed on the grid, and hidden when every error went to the
                            ' message. For example, 3 error rows with 1 unmatched gives 3 > 1, so
                            ' the column is shown.
                            If .Grid.ErrorData.Rows.Count > listOfRowsNoLongerPresentOnTheGrid.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DisabledReadOnly
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If

                            ' Merged error rows count as pending changes, so the grid is marked
                            ' dirty.
                            .Grid.IsDirty = True
                        Else
                            ' With no error data, the error button column is hidden and the
                            ' freshly loaded grid counts as unchanged.
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .Grid.IsDirty = False
                        End If

                        ' Cleared after merging, so a later refresh does not merge the same errors
                        ' a second time.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(dtGrid, Nothing)
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

                    Else
                        ' With no tax return, the grid is hidden and no list is fetched.
                        .Grid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    ' Permissions set in either branch only take effect here.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As Structures.ScreenDataException
                    ' The exception's own message, parameter text and user message are passed on
                    ' to the abort.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    ' Any other exception aborts the screen with no extra text.
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Returns True only when the message list is empty; any messages are shown joined by
        ''' newlines before False is returned.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim listOfValidationMessages As New List(Of String)
                If listOfValidationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, listOfValidationMessages), False)
                Return listOfValidationMessages.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Saves the current TaxReturnID, which may be Nothing, together with every control value,
        ''' in the exact argument order that Save takes. On success the returned ID replaces
        ''' TaxReturnID and IsDirty is cleared; on failure the user sees the result's error message.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxReturn_NonUSCompany.Save(.TaxReturnID,
                                                                                                    .NonUSCompanyYNAnswerIDComboBox.SelectedValue,
                                                                                                    .NonUSCompany10PercentYNAnswerIDComboBox.SelectedValue,
                                                                                                    .NonUSCompany50PercentYNAnswerIDComboBox.SelectedValue,
                                                                                                    .NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValue,
                                                                                                    .NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValue,
                                                                                                    .NonUSCompanyFamilyPercentIDComboBox.SelectedValue,
                                                                                                    .NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValue,
                                                                                                    .NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValue,
                                                                                                    CStr(.NonUSCompanyNotesTextBox.Value),
                                                                                                    Nothing, Nothing)
                If result.Success Then
                    .TaxReturnID = result.ReturnValue
                    IsDirty = False
                Else
                    ' Failures other than validation are also logged before the user message is
                    ' shown.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied on success and on failure alike, so the configuration always reflects the
                ' latest save attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function

    End Class


End Namespace
