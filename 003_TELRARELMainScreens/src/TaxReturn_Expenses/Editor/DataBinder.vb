' Loads and saves the data behind the tax return expenses editor, moving values between the data
' layer and the controls held in the shared Configuration's Fields. RefreshControls resets the
' fields on its first pass, takes the TaxReturnID from the spawn parameters, reads the single
' header row through LoadScreenData and fills the two Yes/No combo boxes. The two Refresh_ grid
' methods each fetch the expense list for the current TaxReturnID, add status columns, and merge
' back any rows held in the grid's ErrorData before rebinding. Main_PreSave reports whether saving
' may go on. Main_Save writes the header and stores the returned TaxReturnID, which the grid
' refreshes need before they will load any rows.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Main.Screens.TaxReturn_Expenses.Editor.Fields
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports System.Data

Namespace TaxReturn_Expenses.Editor
    Public Class DataBinder
        ''' <summary>
        ''' Cleared by the constructor, at the end of RefreshControls and after a successful
        ''' Main_Save; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Shared screen configuration. Fields carries the controls and key values, and the abort
        ''' flag decides whether a refresh stops early or reports a critical error.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fills SCREENDATA.CacheItem with the header row for the current TaxReturnID, or clears it
        ''' when there is none, so the later reads in RefreshControls never run against a stale
        ''' item. A failed fetch, or a result that is not a single row, throws ScreenDataException,
        ''' which this method does not catch.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                'Main Screen Data
                If .TaxReturnID IsNot Nothing Then
                    Dim screenItem As CacheItem = RENNONOR.DataLayer.TaxReturn_Expenses.Get(.TaxReturnID, Nothing)
                    If Not screenItem.Success Then Throw New ScreenDataException(screenItem, False, False)
                    If Not screenItem.IsSingleRow Then Throw New ScreenDataException(screenItem, True, False)
                    SCREENDATA.CacheItem = screenItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Rebuilds the header controls from the data layer. The order matters: TaxReturnID must be
        ''' set before LoadScreenData runs, and CacheItem must be loaded before the field reads.
        ''' Each read is skipped when TaxReturnID is Nothing, because CacheItem is then Nothing.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                'suppress events while initialising data
                WFSV.IsSuppressEvents = True
                'PARENT
                If Not _cfg.IsInitialised Then 'But add reset string below also if you want to reset values
                    .ClientID = Nothing
                    .HasTaxExpense_NonUS = False
                    .HasTaxExpense_US = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .NonUSExpenseYNAnswerIDComboBox.SelectedValue = Nothing
                    .USExpenseYNAnswerIDComboBox.SelectedValue = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If
                LoadScreenData()
                ' Events are switched back on before the early exit, otherwise the screen would be
                ' left with events suppressed.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If
                ' ClientID is read as a nullable Integer, while the flags below are read as
                ' Boolean.
                If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Expenses.Fields.CLIENTID, True)
                If .TaxReturnID IsNot Nothing Then .HasTaxExpense_NonUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Expenses.Fields.HASTAXEXPENSE_NONUS, True)
                If .TaxReturnID IsNot Nothing Then .HasTaxExpense_US = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Expenses.Fields.HASTAXEXPENSE_US, True)
                If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Expenses.Fields.ISNOTVALIDNATIONALITY, True)
                If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Expenses.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                'Load ComboBox CacheItems
                SCREENDATA.NonUSExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                ' The Yes/No list is loaded whatever the TaxReturnID is, so a screen with no tax
                ' return still offers choices. A failed load throws before Initialize binds the ID
                ' and name columns.
                If Not SCREENDATA.NonUSExpenseYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.NonUSExpenseYNAnswerIDComboBox_CACHEITEM, False, False)
                .NonUSExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.NonUSExpenseYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
                ' SelectedValue is set only after Initialize has bound the list, so the stored
                ' answer ID has an item to match.
                If .TaxReturnID IsNot Nothing Then .NonUSExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Expenses.Fields.NONUSEXPENSEYNANSWERID, True)
                ' The US combo gets its own CacheItem from a separate call, made with the same
                ' arguments as the non-US one.
                SCREENDATA.USExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.USExpenseYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USExpenseYNAnswerIDComboBox_CACHEITEM, False, False)
                .USExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.USExpenseYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then .USExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Expenses.Fields.USEXPENSEYNANSWERID, True)
            End With

            'Now events have been suppressed make sure the screen is marked NOT dirty
            WFSV.IsSuppressEvents = False
            IsDirty = False
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Reloads the non-US expense grid for the current TaxReturnID and replays onto it any rows
        ''' held in the grid's ErrorData. With no TaxReturnID the grid is only disabled. Any
        ''' exception is turned into an abort on _cfg, and the Finally reports it through
        ''' MainForm.ScreenCriticalError, so no exception reaches the caller.
        ''' </summary>
        Public Sub Refresh_TaxExpense_NonUSGrid()
            With _cfg.Fields
                Try
                    If .TaxReturnID Is Nothing Then
                        .TaxExpense_NonUSGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        TaxExpense_NonUSGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxExpense_NonUSList.Get(.TaxReturnID)
                        If Not TaxExpense_NonUSGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TaxExpense_NonUSGrid_DATA.CacheItem, False, False)
                        .TaxExpense_NonUSGrid.ControlPermissions.RuntimePermissionType = PermissionType.Write
                        Dim dtGrid As DataTable = TaxExpense_NonUSGrid_DATA.CacheItem.Data
                        ' Add validation/additional columns. Note: do this after Data has been cached - the validators must be for fields in the original data source table
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_NonUSGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_NonUSGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_NonUSGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_NonUSGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_NonUSGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        'Process any row errors for the screen data and report them
                        If .TaxExpense_NonUSGrid.ErrorData IsNot Nothing Then
                            Dim missingParentRowsList As New List(Of String)
                            ' Each error row is handled in one of three ways: matched by
                            ' TaxExpenseID and copied over its grid row, unmatched and listed for
                            ' the user, or without an ID and inserted at the top.
                            For Each rowError As DataRow In .TaxExpense_NonUSGrid.ErrorData.Rows
                                Dim taxExpenseID As Integer? = rowError.Field(Of Integer?)(TaxExpense_NonUSGrid_Columns.TaxExpenseID.ColumnName)
                                If taxExpenseID IsNot Nothing Then
                                    ' Attempt to locate related grid row
                                    Dim gridRows = From row As DataRow In dtGrid.Rows
                                                   Where row.Field(Of Integer?)(TaxExpense_NonUSGrid_Columns.TaxExpenseID.ColumnName) = taxExpenseID
                                                   Select row
                                    If Not gridRows.Any Then
                                        Dim rowErrorMsg As String = rowError.Field(Of String)(TaxExpense_NonUSGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Each entry keeps only the part of the error text from
                                        ' the first '*' onwards, with one entry per unmatched ID.
                                        missingParentRowsList.Add($"{TaxExpense_NonUSGrid_Columns.TaxExpenseID.ColumnName}: {taxExpenseID}{vbCrLf}{rowErrorMsg.Substring(rowErrorMsg.IndexOf("*"c)) & vbCrLf}")
                                    Else
                                        ' The whole ItemArray is copied, so the error row's
                                        ' values, including its status columns, replace the
                                        ' matched row's values position by position.
                                        dtGrid.Rows(dtGrid.Rows.IndexOf(gridRows(0))).ItemArray = rowError.ItemArray
                                    End If
                                Else
                                    'Row has not yet been (successfully) inserted into the DB so no "natural" identifier. Don't attempt to match via unique same fields as they might change
                                    Dim errRow As DataRow = dtGrid.NewRow
                                    errRow.ItemArray = rowError.ItemArray
                                    ' Inserting at index 0 puts the rows with no ID at the top of
                                    ' the grid.
                                    dtGrid.Rows.InsertAt(errRow, 0)
                                End If
                            Next
                            If missingParentRowsList.Count > 0 Then
                                ' A row that was in error could not be matched to a displayed grid row. Notify the user.
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingParentRowsList.ToArray)}", False)
                            End If
                            ' Example: 3 error rows with 1 unmatched gives 3 > 1, so the error
                            ' button is enabled. 2 error rows, both unmatched, gives 2 > 2, which
                            ' is False, so the button is disabled. Rows inserted without an ID
                            ' count toward the total but never toward the unmatched list.
                            If .TaxExpense_NonUSGrid.ErrorData.Rows.Count > missingParentRowsList.Count Then
                                'The number of RowError rows passed back is greater than the ones we can not match to a parent grid row, so NOT all rows are missing parents
                                'This means that we can enable the error button for the valid (parent) rows
                                TaxExpense_NonUSGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                            Else
                                'If we found ALL the RowError rows parents in the dtGrid, then do not enable the error button by default
                                TaxExpense_NonUSGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            End If
                            ' The grid stays dirty because the replayed rows have not been saved.
                            .TaxExpense_NonUSGrid.IsDirty = True
                        Else
                            TaxExpense_NonUSGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            .TaxExpense_NonUSGrid.IsDirty = False
                        End If
                        ' ErrorData is cleared once it has been merged, so a later refresh does
                        ' not apply the same errors again.
                        .TaxExpense_NonUSGrid.ErrorData = Nothing
                        .TaxExpense_NonUSGrid.RefreshGrid(dtGrid, Nothing)
                        ' The design permission becomes Write only once data is bound.
                        ' ApplyPermissionType below then applies whichever setting this pass left,
                        ' in both branches.
                        .TaxExpense_NonUSGrid.ControlPermissions.DesignPermissionType = PermissionType.Write
                    End If
                    .TaxExpense_NonUSGrid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
                    ' ScreenDataException passes its own message, parameter text and user message.
                    ' Any other exception aborts with only the exception itself.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    If (_cfg.IsAbortAndClose) Then My.Forms.MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Follows the same steps as Refresh_TaxExpense_NonUSGrid, using the US list, grid and
        ''' column set. Keep the two methods in step when changing either one.
        ''' </summary>
        Public Sub Refresh_TaxExpense_USGrid()
            With _cfg.Fields
                Try
                    If .TaxReturnID Is Nothing Then
                        .TaxExpense_USGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        TaxExpense_USGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxExpense_USList.Get(.TaxReturnID)
                        If Not TaxExpense_USGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TaxExpense_USGrid_DATA.CacheItem, False, False)
                        .TaxExpense_USGrid.ControlPermissions.RuntimePermissionType = PermissionType.Write
                        Dim dtGrid As DataTable = TaxExpense_USGrid_DATA.CacheItem.Data
                        ' Add validation/additional columns. Note: do this after Data has been cached - the validators must be for fields in the original data source table
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_USGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_USGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_USGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_USGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dtGrid.Columns.Add(New DataColumn(TaxExpense_USGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        'Process any row errors for the screen data and report them
                        If .TaxExpense_USGrid.ErrorData IsNot Nothing Then
                            Dim missingParentRowsList As New List(Of String)
                            For Each rowError As DataRow In .TaxExpense_USGrid.ErrorData.Rows
                                Dim taxExpenseID As Integer? = rowError.Field(Of Integer?)(TaxExpense_USGrid_Columns.TaxExpenseID.ColumnName)
                                If taxExpenseID IsNot Nothing Then
                                    ' Attempt to locate related grid row
                                    Dim gridRows = From row As DataRow In dtGrid.Rows
                                                   Where row.Field(Of Integer?)(TaxExpense_USGrid_Columns.TaxExpenseID.ColumnName) = taxExpenseID
                                                   Select row
                                    If Not gridRows.Any Then
                                        Dim rowErrorMsg As String = rowError.Field(Of String)(TaxExpense_USGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        missingParentRowsList.Add($"{TaxExpense_USGrid_Columns.TaxExpenseID.ColumnName}: {taxExpenseID}{vbCrLf}{rowErrorMsg.Substring(rowErrorMsg.IndexOf("*"c)) & vbCrLf}")
                                    Else
                                        dtGrid.Rows(dtGrid.Rows.IndexOf(gridRows(0))).ItemArray = rowError.ItemArray
                                    End If
                                Else
                                    'Row has not yet been (successfully) inserted into the DB so no "natural" identifier. Don't attempt to match via unique same fields as they might change
                                    Dim errRow As DataRow = dtGrid.NewRow
                                    errRow.ItemArray = rowError.ItemArray
                                    dtGrid.Rows.InsertAt(errRow, 0)
                                End If
                            Next
                            If missingParentRowsList.Count > 0 Then
                                ' A row that was in error could not be matched to a displayed grid row. Notify the user.
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingParentRowsList.ToArray)}", False)
                            End If
                            ' This uses the same count rule as the non-US grid: the button is
                            ' enabled only when at least one error row was not added to the
                            ' unmatched list.
                            If .TaxExpense_USGrid.ErrorData.Rows.Count > missingParentRowsList.Count Then
                                'The number of RowError rows passed back is greater than the ones we can not match to a parent grid row, so NOT all rows are missing parents
                                'This means that we can enable the error button for the valid (parent) rows
                                TaxExpense_USGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                            Else
                                'If we found ALL the RowError rows parents in the dtGrid, then do not enable the error button by default
                                TaxExpense_USGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            End If
                            .TaxExpense_USGrid.IsDirty = True
                        Else
                            TaxExpense_USGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            .TaxExpense_USGrid.IsDirty = False
                        End If
                        .TaxExpense_USGrid.ErrorData = Nothing
                        .TaxExpense_USGrid.RefreshGrid(dtGrid, Nothing)
                        .TaxExpense_USGrid.ControlPermissions.DesignPermissionType = PermissionType.Write
                    End If
                    .TaxExpense_USGrid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    If (_cfg.IsAbortAndClose) Then My.Forms.MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Collects messages that would block a save and shows them in one box, joined by line
        ''' breaks. Returns True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            Dim outputMessageList As New List(Of String)
            With _cfg.Fields
            End With
            If outputMessageList.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, outputMessageList), False)
            End If
            Return outputMessageList.Count = 0
        End Function

        ''' <summary>
        ''' Writes the header record from the current TaxReturnID and the SelectedValue of both
        ''' combo boxes, passed as they are.
        ''' </summary>
        Public Function Main_Save() As Boolean

            'Perform the save of the top record
            With _cfg.Fields
                Dim proc As ProcResult = RENNONOR.DataLayer.TaxReturn_Expenses.Save(.TaxReturnID, .NonUSExpenseYNAnswerIDComboBox.SelectedValue, .USExpenseYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
                If proc.Success Then
                    ' Storing ReturnValue as TaxReturnID lets grid refreshes follow the save of a
                    ' header that had no ID, since those refreshes load nothing while TaxReturnID
                    ' is Nothing.
                    .TaxReturnID = proc.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures flagged IsNotValidation are logged, but every failure shows
                    ' the user message.
                    If proc.IsNotValidation Then
                        MainForm.LogScreenProcResultError(proc)
                    End If
                    MessageBoxHelper.ShowOK(proc.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied on success and on failure alike, so _cfg reflects the last save attempt.
                _cfg.HasRowVersionValidation = proc.HasRowVersionValidation
                Return proc.Success
            End With
        End Function
    End Class
End Namespace
