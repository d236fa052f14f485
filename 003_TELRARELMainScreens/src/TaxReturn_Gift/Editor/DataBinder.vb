' Binds a gift tax return editing screen to its data layer: it loads one tax return row and yes/no
' answer lists into three combo boxes, fills three gift grids, and saves the three answers back.
' All methods work through `_cfg.Fields`, and their results go into `SCREENDATA` and the per-grid
' `_DATA` holders. `RefreshControls` must run first. It sets `TaxReturnID`, and both the grid
' refreshes and `Main_Save` depend on that value. A null `TaxReturnID` means no record is loaded:
' values stay cleared and the grids are hidden. `Main_Save` writes back the ID it gets from the
' save, so a later refresh loads the saved record.
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common

Namespace TaxReturn_Gift.Editor
Partial Public Class DataBinder


#Region " Properties "

    ''' <summary>
    ''' Configuration passed in at construction and shared by every method, which reads and writes
    ''' screen fields through its `Fields` member and reports fatal errors through its
    ''' abort-and-close state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after a load in `RefreshControls` and after a successful `Main_Save`, so it starts
    ''' false whenever the screen matches stored data.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Stores the configuration only; no data is loaded until `RefreshControls` is called.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        Me._cfg = configuration
        Me.IsDirty = False
    End Sub

#End Region

#Region " Load & Refresh "

#Region " RefreshControls "

    ''' <summary>
    ''' Puts the tax return row for the current `TaxReturnID` into `SCREENDATA.CacheItem`, or sets
    ''' it to Nothing when there is no ID. Callers then read single values from it.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            ' With no ID there is nothing to fetch, so the cache item is cleared instead.
            ' `RefreshControls` only reads from it when the ID has a value.
            If .TaxReturnID.HasValue Then
                Dim loadedItem As CacheItem = RENNONOR.DataLayer.TaxReturn_Gift.Get(.TaxReturnID, Nothing)
                ' A failed fetch and a fetch that does not return exactly one row both throw. The
                ' second argument, True, marks the not-single-row case. Neither is caught here, so
                ' the exception reaches the caller of `RefreshControls`.
                If Not loadedItem.Success Then
                    Throw New ScreenDataException(loadedItem, False, False)
                ElseIf Not loadedItem.IsSingleRow Then
                    Throw New ScreenDataException(loadedItem, True, False)
                End If
                ' Stored only after both checks pass, so a bad result never replaces the previous
                ' cache item.
                SCREENDATA.CacheItem = loadedItem
            Else
                ' Clearing it here prevents a row from an earlier load staying attached to a
                ' screen with no record.
                SCREENDATA.CacheItem = Nothing
            End If
        End With

    End Sub

    ''' <summary>
    ''' Fills every screen field and combo box from the loaded row. The combo lists are fetched
    ''' again on each call. Any failed fetch throws `ScreenDataException` out of this method.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields
            ' Events are suppressed while the code assigns values, so the assignments are not
            ' handled as user edits. The flag is reset on both the early return and the normal
            ' end.
            WFSV.IsSuppressEvents = True

            ' Only the first refresh resets the fields and takes `TaxReturnID` from the spawn
            ' parameters. Later refreshes keep the current ID, including one written by
            ' `Main_Save` for a newly created record.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .HasTaxGift_FromCorp = False
                .HasTaxGift_FromPerson = False
                .HasTaxGift_ToPerson = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .GivenGiftYNAnswerIDComboBox.SelectedValue = Nothing
                .ReceivedCorporateGiftYNAnswerIDComboBox.SelectedValue = Nothing
                .ReceivedGiftYNAnswerIDComboBox.SelectedValue = Nothing

                ' Set after the reset above, which clears it to Nothing first. The spawn parameter
                ' alone then decides whether an existing record is opened.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            ' Loads the row for whatever `TaxReturnID` now holds. It must come before the value
            ' reads below, which use `SCREENDATA.CacheItem`.
            LoadScreenData()

            ' If the configuration is already marked to abort, the method stops before populating
            ' anything and turns event handling back on.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            'set values
            If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Gift.Fields.CLIENTID, True)
            ' Each value is read only when a record exists. Without one, the fields keep their
            ' cleared values from the first-load reset.
            If .TaxReturnID.HasValue Then .HasTaxGift_FromCorp = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Gift.Fields.HASTAXGIFT_FROMCORP, True)
            If .TaxReturnID.HasValue Then .HasTaxGift_FromPerson = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Gift.Fields.HASTAXGIFT_FROMPERSON, True)
            If .TaxReturnID.HasValue Then .HasTaxGift_ToPerson = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Gift.Fields.HASTAXGIFT_TOPERSON, True)
            If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Gift.Fields.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_Gift.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            'GivenGiftYNAnswerIDComboBox
            SCREENDATA.GivenGiftYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(Nothing, Nothing, True, Nothing)
            ' Each combo box gets its own answer-list fetch with identical arguments. A failed
            ' fetch throws immediately, leaving the later combo boxes unfilled.
            If Not SCREENDATA.GivenGiftYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.GivenGiftYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            ' Binds the answer list with the answer ID column as the value and the answer name
            ' column as the display text. The stored answer IDs can then be matched below.
            .GivenGiftYNAnswerIDComboBox.Initialize(SCREENDATA.GivenGiftYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
            ' The saved answer ID is applied after `Initialize`, so it selects from the list just
            ' bound. For a new record the selection stays as it is.
            If .TaxReturnID.HasValue Then .GivenGiftYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Gift.Fields.GIVENGIFTYNANSWERID, True)

            'ReceivedCorporateGiftYNAnswerIDComboBox
            SCREENDATA.ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(Nothing, Nothing, True, Nothing)
            If Not SCREENDATA.ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            ' Same bind-then-select sequence as the given-gift combo box, using the corporate-gift
            ' answer column.
            .ReceivedCorporateGiftYNAnswerIDComboBox.Initialize(SCREENDATA.ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID.HasValue Then .ReceivedCorporateGiftYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Gift.Fields.RECEIVEDCORPORATEGIFTYNANSWERID, True)

            'ReceivedGiftYNAnswerIDComboBox
            SCREENDATA.ReceivedGiftYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(Nothing, Nothing, True, Nothing)
            If Not SCREENDATA.ReceivedGiftYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.ReceivedGiftYNAnswerIDComboBox_CACHEITEM, False, False)
            End If
            ' Same bind-then-select sequence, using the received-gift answer column.
            .ReceivedGiftYNAnswerIDComboBox.Initialize(SCREENDATA.ReceivedGiftYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID.HasValue Then .ReceivedGiftYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_Gift.Fields.RECEIVEDGIFTYNANSWERID, True)

            ' Events are restored only once every value is in place, so handlers never see a
            ' half-filled screen.
            WFSV.IsSuppressEvents = False
            ' Loading stored data is not a user change, so the screen is marked clean.
            Me.IsDirty = False
        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region " Refresh Grids "

    ''' <summary>
    ''' Reloads the corporate-gift grid for the current tax return. It first merges any rows left in
    ''' the grid's `ErrorData` from an earlier failed save. Failures are converted into the
    ''' configuration's abort-and-close state rather than thrown.
    ''' </summary>
    Public Sub Refresh_TaxGift_FromCorpGrid()

        With _cfg.Fields
            Try
                ' With no tax return there are no gifts to list. The grid is hidden instead, which
                ' is the `Else` branch below.
                If .TaxReturnID.HasValue Then

                    TaxGift_FromCorpGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxGift_FromCorpList.Get(.TaxReturnID)
                    If Not TaxGift_FromCorpGrid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(TaxGift_FromCorpGrid_DATA.CacheItem)
                    End If
                    ' Runtime permission is set as soon as data loads successfully. Design
                    ' permission is decided separately below, and both are applied together at the
                    ' end.
                    .TaxGift_FromCorpGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                    ' Bookkeeping columns are added to the loaded table. When a column with a
                    ' `DefaultValue` is added, existing rows receive that default. Every loaded
                    ' row therefore starts valid, not deleted, unchanged, with no error flag and
                    ' empty error text.
                    Dim dt As DataTable = TaxGift_FromCorpGrid_DATA.CacheItem.Data
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    ' These five columns must exist before merging, because the error rows'
                    ' `ItemArray` is copied in by position. The merge relies on `ErrorData` having
                    ' the same columns in the same order.
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromCorpGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'needed for manage grid row screen. updated from gridform
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' `ErrorData` holds rows that were not saved because of errors. They are
                    ' merged so the user sees them again with their error text.
                    If .TaxGift_FromCorpGrid.ErrorData IsNot Nothing Then
                        'merge the error data rows
                        Dim lErrors As New List(Of String)
                        For Each row As DataRow In .TaxGift_FromCorpGrid.ErrorData.Rows
                            Dim primaryID As Integer? = row.Field(Of Integer?)(Fields.TaxGift_FromCorpGrid_Columns.TaxGiftID.ColumnName)
                            ' A row with a `TaxGiftID` is an edit of an existing gift and replaces
                            ' the matching loaded row. A row without an ID is a new, unsaved gift.
                            If primaryID.HasValue Then
                                ' Compares nullable integers. A loaded row with a null ID yields
                                ' Nothing for the comparison, which `Where` treats as false, so it
                                ' never matches.
                                Dim lrows As IEnumerable(Of DataRow) = From existingRow As DataRow In dt.Rows.Cast(Of Object) Where existingRow.Field(Of Integer?)(Fields.TaxGift_FromCorpGrid_Columns.TaxGiftID.ColumnName) = primaryID Select existingRow
                                Dim existingRows As IEnumerable(Of DataRow) = From existingRow As DataRow In lrows Select existingRow
                                If Not existingRows.Any() Then
                                    'error on row that doesn't exist on grid - likely deleted or updated on another client. return error to user
                                    Dim sErrorText As String = row.Field(Of String)(Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Reports the ID plus the error text from its first `*`
                                    ' onward. For example, ID 9 with text "Row failed *Amount
                                    ' required" adds "TaxGiftID column name: 9", a newline, then
                                    ' "*Amount required".
                                    lErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.TaxGift_FromCorpGrid_Columns.TaxGiftID.ColumnName, primaryID, vbNewLine, sErrorText.Substring(sErrorText.IndexOf("*"c)) & vbNewLine))
                                Else
                                    ' Overwrites the first matching loaded row with the error
                                    ' row's values, keeping its position in the grid.
                                    dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = row.ItemArray
                                End If
                            Else
                                ' New unsaved rows are inserted at index 0, so they appear at the
                                ' top of the grid.
                                Dim newRow As DataRow = dt.NewRow()
                                newRow.ItemArray = row.ItemArray
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        Next
                        ' All error rows that could not be placed are reported in one message,
                        ' after the loop.
                        If lErrors.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, lErrors.ToArray)}")
                        ' The error button column is shown only if at least one error row landed
                        ' in the grid. For example, 3 error rows with 1 unplaced gives 3 > 1, so
                        ' the column is editable. With 2 rows and both unplaced, 2 > 2 is false
                        ' and the column is hidden.
                        If .TaxGift_FromCorpGrid.ErrorData.Rows.Count > lErrors.Count Then
                            Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Editable
                        Else
                            Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        ' Merged error rows are unsaved changes, so the grid is marked dirty.
                        ' Without merged errors it is clean.
                        .TaxGift_FromCorpGrid.IsDirty = True
                    Else
                        Fields.TaxGift_FromCorpGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .TaxGift_FromCorpGrid.IsDirty = False
                    End If

                    ' Cleared before the grid refresh, so the same error rows are not merged again
                    ' on the next call.
                    .TaxGift_FromCorpGrid.ErrorData = Nothing
                    ' Passes the merged table, including inserted and overwritten rows, to the
                    ' grid.
                    .TaxGift_FromCorpGrid.RefreshGrid(dt)

                    .TaxGift_FromCorpGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable

                Else
                    .TaxGift_FromCorpGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If
                ' Runs for both the shown and hidden cases, so the grid's visibility always
                ' matches whether a tax return exists.
                .TaxGift_FromCorpGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' A data failure is recorded with its message, parameter text and user message,
                ' and the method returns normally.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' Checks the configuration flag rather than whether this call failed, so an abort
                ' state set earlier also triggers the critical-error handling here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End With

    End Sub

    ''' <summary>
    ''' Same load, merge, permission and error handling as the corporate-gift grid, using the
    ''' received-from-person gift list and grid.
    ''' </summary>
    Public Sub Refresh_TaxGift_FromPersonGrid()

        With _cfg.Fields
            Try
                If .TaxReturnID.HasValue Then

                    TaxGift_FromPersonGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxGift_FromPersonList.Get(.TaxReturnID)
                    If Not TaxGift_FromPersonGrid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(TaxGift_FromPersonGrid_DATA.CacheItem)
                    End If
                    .TaxGift_FromPersonGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                    Dim dt As DataTable = TaxGift_FromPersonGrid_DATA.CacheItem.Data
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromPersonGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'needed for manage grid row screen. updated from gridform
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If .TaxGift_FromPersonGrid.ErrorData IsNot Nothing Then
                        'merge the error data rows
                        Dim lErrors As New List(Of String)
                        For Each row As DataRow In .TaxGift_FromPersonGrid.ErrorData.Rows
                            Dim primaryID As Integer? = row.Field(Of Integer?)(Fields.TaxGift_FromPersonGrid_Columns.TaxGiftID.ColumnName)
                            If primaryID.HasValue Then
                                ' Null IDs never match here, as in the corporate-gift merge. The
                                ' same positional `ItemArray` copy rules apply below.
                                Dim lrows As IEnumerable(Of DataRow) = From existingRow As DataRow In dt.Rows.Cast(Of Object) Where existingRow.Field(Of Integer?)(Fields.TaxGift_FromPersonGrid_Columns.TaxGiftID.ColumnName) = primaryID Select existingRow
                                Dim existingRows As IEnumerable(Of DataRow) = From existingRow As DataRow In lrows Select existingRow
                                If Not existingRows.Any() Then
                                    'error on row that doesn't exist on grid - likely deleted or updated on another client. return error to user
                                    Dim sErrorText As String = row.Field(Of String)(Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    lErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.TaxGift_FromPersonGrid_Columns.TaxGiftID.ColumnName, primaryID, vbNewLine, sErrorText.Substring(sErrorText.IndexOf("*"c)) & vbNewLine))
                                Else
                                    dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow()
                                newRow.ItemArray = row.ItemArray
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        Next
                        If lErrors.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, lErrors.ToArray)}")
                        If .TaxGift_FromPersonGrid.ErrorData.Rows.Count > lErrors.Count Then
                            Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Editable
                        Else
                            Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        .TaxGift_FromPersonGrid.IsDirty = True
                    Else
                        Fields.TaxGift_FromPersonGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .TaxGift_FromPersonGrid.IsDirty = False
                    End If

                    .TaxGift_FromPersonGrid.ErrorData = Nothing
                    .TaxGift_FromPersonGrid.RefreshGrid(dt)

                    .TaxGift_FromPersonGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable

                Else
                    .TaxGift_FromPersonGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If
                .TaxGift_FromPersonGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End With

    End Sub

    ''' <summary>
    ''' Same load, merge, permission and error handling as the other two grids, using the
    ''' given-to-person gift list and grid.
    ''' </summary>
    Public Sub Refresh_TaxGift_ToPersonGrid()

        With _cfg.Fields
            Try
                If .TaxReturnID.HasValue Then

                    TaxGift_ToPersonGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxGift_ToPersonList.Get(.TaxReturnID)
                    If Not TaxGift_ToPersonGrid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(TaxGift_ToPersonGrid_DATA.CacheItem)
                    End If
                    .TaxGift_ToPersonGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                    Dim dt As DataTable = TaxGift_ToPersonGrid_DATA.CacheItem.Data
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_ToPersonGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'needed for manage grid row screen. updated from gridform
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If .TaxGift_ToPersonGrid.ErrorData IsNot Nothing Then
                        'merge the error data rows
                        Dim lErrors As New List(Of String)
                        For Each row As DataRow In .TaxGift_ToPersonGrid.ErrorData.Rows
                            Dim primaryID As Integer? = row.Field(Of Integer?)(Fields.TaxGift_ToPersonGrid_Columns.TaxGiftID.ColumnName)
                            If primaryID.HasValue Then
                                ' Null IDs never match here either. Unmatched error rows are
                                ' reported, and rows without an ID are inserted at the top.
                                Dim lrows As IEnumerable(Of DataRow) = From existingRow As DataRow In dt.Rows.Cast(Of Object) Where existingRow.Field(Of Integer?)(Fields.TaxGift_ToPersonGrid_Columns.TaxGiftID.ColumnName) = primaryID Select existingRow
                                Dim existingRows As IEnumerable(Of DataRow) = From existingRow As DataRow In lrows Select existingRow
                                If Not existingRows.Any() Then
                                    'error on row that doesn't exist on grid - likely deleted or updated on another client. return error to user
                                    Dim sErrorText As String = row.Field(Of String)(Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    lErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.TaxGift_ToPersonGrid_Columns.TaxGiftID.ColumnName, primaryID, vbNewLine, sErrorText.Substring(sErrorText.IndexOf("*"c)) & vbNewLine))
                                Else
                                    dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = row.ItemArray
                                End If
                            Else
                                Dim newRow As DataRow = dt.NewRow()
                                newRow.ItemArray = row.ItemArray
                                dt.Rows.InsertAt(newRow, 0)
                            End If
                        Next
                        If lErrors.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, lErrors.ToArray)}")
                        If .TaxGift_ToPersonGrid.ErrorData.Rows.Count > lErrors.Count Then
                            Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Editable
                        Else
                            Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        .TaxGift_ToPersonGrid.IsDirty = True
                    Else
                        Fields.TaxGift_ToPersonGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .TaxGift_ToPersonGrid.IsDirty = False
                    End If

                    .TaxGift_ToPersonGrid.ErrorData = Nothing
                    .TaxGift_ToPersonGrid.RefreshGrid(dt)

                    .TaxGift_ToPersonGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable

                Else
                    .TaxGift_ToPersonGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If
                .TaxGift_ToPersonGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End With

    End Sub

#End Region

#End Region

#Region " Save  "

#Region " Main_PreSave (Calculations etc) "

    ''' <summary>
    ''' Collects validation messages into `errorList`. If there are any, it shows them joined by
    ''' newlines and returns False; otherwise it returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim errorList As New List(Of String)
            If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)
            Return (errorList.Count = 0)
        End With

    End Function

#End Region

#Region " Main_Save "

    ''' <summary>
    ''' Saves the current record's three answers. On success it takes the returned ID as the
    ''' record's `TaxReturnID`, and it shows the user message on any failure.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            ' The argument order is received gift, received corporate gift, then given gift. This
            ' differs from the order used when loading, so changes must follow the save signature.
            ' A null `TaxReturnID` is passed as is for a record not yet stored.
            Dim pr As ProcResult = RENNONOR.DataLayer.TaxReturn_Gift.Save(
                           .TaxReturnID,
                           .ReceivedGiftYNAnswerIDComboBox.SelectedValue,
                           .ReceivedCorporateGiftYNAnswerIDComboBox.SelectedValue,
                           .GivenGiftYNAnswerIDComboBox.SelectedValue,
                           Nothing,
                           Nothing
                        )

            If pr.Success Then
                ' Stores the ID returned by the save. A newly created record then has an ID, so
                ' later refreshes load it and show the grids.
                .TaxReturnID = pr.ReturnValue
                Me.IsDirty = False
            Else
                ' Only failures that are not validation failures are logged. The user message is
                ' shown for every failure.
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied from every result, successful or not, so the configuration reflects the
            ' latest save attempt.
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

            ' The caller learns only success or failure; messages have already been shown here.
            Return pr.Success

        End With

    End Function

#End Region

#End Region

End Class
End Namespace
