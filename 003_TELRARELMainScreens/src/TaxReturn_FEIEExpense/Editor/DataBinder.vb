' Loads one tax return's FEIE expense record and a yes/no answer list into the screen fields,
' fills the expense grid, and saves the chosen answer back. RefreshControls resets the fields on
' first load, calls LoadScreenData to fill SCREENDATA.CacheItem, then copies values into the
' fields while events are suppressed. Refresh_TaxExpense_FEIEGrid reloads the grid for the same
' TaxReturnID, adds tracking columns and merges rows kept in the grid's ErrorData. Main_PreSave
' runs before Main_Save, which stores the TaxReturnID returned by the save and clears IsDirty on
' success.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL
Imports Telerik.WinControls.UI.TreeView


Namespace TaxReturn_FEIEExpense.Editor
Partial Public Class DataBinder

    ''' <summary>
    ''' Every method here reads or writes this configuration's Fields, spawn parameters and abort
    ''' state.
    ''' </summary>
    Dim ReadOnly _cfg As Configuration 'Original config
    ''' <summary>
    ''' Cleared at construction, after each completed RefreshControls and after a successful
    ''' Main_Save; no code in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#Region "ReadScreenData"

    ''' <summary>
    ''' With a TaxReturnID, exactly one row must come back: a failed fetch and a result that is not
    ''' a single row both throw ScreenDataException, with the second argument telling them apart.
    ''' Without an ID the cache is cleared, and RefreshControls then skips every read from it.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_FEIEExpense.Get(.TaxReturnID, Nothing)
                If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem, False, False)
                If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True, False)
                SCREENDATA.CacheItem = screenCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

#End Region
    Public Sub RefreshControls()
        With _cfg.Fields

            ' Suppressing events keeps the field assignments below from firing change handlers;
            ' the Finally restores the flag even when loading throws.
            WFSV.IsSuppressEvents = True
            Try

            ' Fields are reset and TaxReturnID is taken from the spawn parameters only before
            ' initialisation. A later refresh keeps the current TaxReturnID, so a reload after
            ' Main_Save uses the ID that the save returned.
            If Not _cfg.IsInitialised Then

                'Pre-visible set up for inputs or comboboxes
                .ClientID = Nothing
                .HasTaxExpense_FEIE = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .FEIEExpenseYNAnswerIDComboBox.SelectedValue = Nothing

                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()

            ' This early return skips the IsDirty reset below, but the Finally still runs.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Return
            End If

            ' Each read is guarded because CacheItem is Nothing without a TaxReturnID. In that
            ' case the fields keep their current values, which on the first pass are the defaults
            ' set above.
            If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_FEIEExpense.Fields.CLIENTID, True)
            If .TaxReturnID IsNot Nothing Then .HasTaxExpense_FEIE = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_FEIEExpense.Fields.HASTAXEXPENSE_FEIE, True) 'Not Nullable
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_FEIEExpense.Fields.ISNOTVALIDNATIONALITY, True) 'Not Nullable
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_FEIEExpense.Fields.TaxReturnStatusID_ISFINAL, True) 'Not Nullable

            'FEIEExpenseYNAnswerIDComboBox
            SCREENDATA.FEIEExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            ' The answer list is fetched on every refresh, whether or not a TaxReturnID exists.
            If Not SCREENDATA.FEIEExpenseYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.FEIEExpenseYNAnswerIDComboBox_CACHEITEM, False, False)
            ' The combo uses the answer ID as its value and the answer name as display text.
            ' SelectedValue is assigned only after Initialize has loaded these items.
            .FEIEExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.FEIEExpenseYNAnswerIDComboBox_CACHEITEM.Data,
                                                      YNAnswer.Fields.YNANSWERID,
                                                      YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .FEIEExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_FEIEExpense.Fields.FEIEEXPENSEYNANSWERID, True)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Cleared after loading so that values set by code here do not count as user edits.
            Me.IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()
        ' ------------------------------------------------------------------------------------------------------------------
        ' Initial Control Values (Visibility etc.) - take place here, after data is loaded but before OnLoad code as we have
        ' the current data state available but still have the option to overide any of the databound/read-only behaviours set
        ' in RefreshControls
        ' ------------------------------------------------------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Any exception here becomes an abort-and-close on the configuration, and the Finally then
    ''' reports it as a critical screen error.
    ''' </summary>
    Public Sub Refresh_TaxExpense_FEIEGrid()
        ' ------------------------------------------------------------------------------------------------------------------
        ' Grids - populate here, don't call PopulateGrid within the control(s)
        ' ------------------------------------------------------------------------------------------------------------------

        With _cfg.Fields


            Try
                Dim Data As DataTable

                ' Without a TaxReturnID no rows are fetched and the grid is forced hidden.
                If .TaxReturnID IsNot Nothing Then

                    TaxExpense_FEIEGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxExpense_FEIEList.Get(.TaxReturnID)
                    If Not TaxExpense_FEIEGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TaxExpense_FEIEGrid_DATA.CacheItem, False, False)

                    ' Grid security at whole-grid level (setting hidden) - this must go before the grid refresh
                    .TaxExpense_FEIEGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                    Data = TaxExpense_FEIEGrid_DATA.CacheItem.Data

                    ' These client-side tracking columns are not part of the fetched data. Their
                    ' defaults make every loaded row start valid, not deleted, unchanged and
                    ' without error.
                    Data.Columns.Add(New DataColumn(Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'DB protects against saving invalid rows
                    Data.Columns.Add(New DataColumn(Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    Data.Columns.Add(New DataColumn(Fields.TaxExpense_FEIEGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    Data.Columns.Add(New DataColumn(Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    Data.Columns.Add(New DataColumn(Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData holds grid rows left over from a failed save. Matching rows are
                    ' overlaid on the fresh data so the user's edits and error text survive the
                    ' reload.
                    If .TaxExpense_FEIEGrid.ErrorData IsNot Nothing Then

                        Dim rowsNoLongerPresent As New List(Of String)

                        For Each row As DataRow In .TaxExpense_FEIEGrid.ErrorData.Rows

                            ' Merge the new info from the Error grid with the main grid data (update not insert)
                            ' the Error grid cursor row is the keyvalue

                            Dim RowValue As Integer? = row.Field(Of Integer?)(Fields.TaxExpense_FEIEGrid_Columns.TaxExpenseID.ColumnName)

                            ' A row with an ID overwrites the fresh row with the same TaxExpenseID
                            ' by ItemArray, so both tables need the same column order. A row
                            ' without an ID only exists on the client.
                            If RowValue IsNot Nothing Then

                                ' New row added on client that only exists on Error grid then update client ID to serverID now set
                                Dim updateRow As DataRow = Data.Rows.Cast(Of DataRow).Where(Function(a) a.Field(Of Integer?)(Fields.TaxExpense_FEIEGrid_Columns.TaxExpenseID.ColumnName) = RowValue).FirstOrDefault()

                                ' The error row's ID no longer exists in the fresh data, so its
                                ' text from the first '*' onward is queued for the message. For
                                ' example, "Row 4 *Amount required" contributes "*Amount
                                ' required".
                                If updateRow Is Nothing Then
                                    Dim errorText As String = row.Field(Of String)(Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    rowsNoLongerPresent.Add($"{Fields.TaxExpense_FEIEGrid_Columns.TaxExpenseID.ColumnName}: {RowValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                                    ' Jumps past the update, leaving the fresh row set unchanged
                                    ' for this ID.
                                    GoTo NextRow
                                End If

                                Data.Rows(Data.Rows.IndexOf(updateRow)).ItemArray = row.ItemArray

                            Else

                                ' This is a new row on the error grid only
                                Dim newrow As DataRow = Data.NewRow()
                                newrow.ItemArray = row.ItemArray
                                ' Client-only rows are inserted at index 0, so they appear above
                                ' the server rows.
                                Data.Rows.InsertAt(newrow, 0)

                            End If

NextRow:

                        Next

                        If rowsNoLongerPresent.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowsNoLongerPresent.ToArray())}", False)
                        End If

                        ' The error button column shows (read-only) only if at least one error row
                        ' was merged. With 3 error rows and 1 missing it shows; with 3 rows and 3
                        ' missing it is hidden.
                        If .TaxExpense_FEIEGrid.ErrorData.Rows.Count > rowsNoLongerPresent.Count Then
                            Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Merged rows hold edits that are not yet saved, so the grid is dirty.
                        .TaxExpense_FEIEGrid.IsDirty = True

                    Else

                        Fields.TaxExpense_FEIEGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        .TaxExpense_FEIEGrid.IsDirty = False
                    End If

                    ' Cleared so the next refresh does not merge the same errors again.
                    .TaxExpense_FEIEGrid.ErrorData = Nothing

                    .TaxExpense_FEIEGrid.RefreshGrid(Data, Nothing)

                    ' This design permission takes effect only when ApplyPermissionType runs
                    ' below, which both branches reach.
                    .TaxExpense_FEIEGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable

                Else
                    ' Force hidden in case the initial screen permission is visible then it will alwys take presedence
                    .TaxExpense_FEIEGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                End If

                .TaxExpense_FEIEGrid.ControlPermissions.ApplyPermissionType()

            Catch exScreenData As ScreenDataException
                ' The exception's message, parameter text and user message are passed on, so the
                ' critical error report can show them.
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' an exception usually means there is a loading/data issue
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End With
    End Sub

    ''' <summary>
    ''' No check adds to errs in the With block, so this currently always returns True without
    ''' showing a message.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        ' ---------------------------------------------------------------------------------------------------
        ' Validation logic before general save logic
        ' ---------------------------------------------------------------------------------------------------

        Dim errs As New List(Of String)
        With _cfg.Fields

        End With

        If errs.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbCrLf, errs), False)
        End If

        Return errs.Count = 0 ' Return Success (True) if there are no issues

    End Function

    Public Function Main_Save() As Boolean
        ' ---------------------------------------------------------------------------------------------------
        ' Main save logic
        ' ---------------------------------------------------------------------------------------------------
        With _cfg.Fields

            ' Saves the selected answer against the current TaxReturnID. A successful save returns
            ' the record's ID, which replaces TaxReturnID before any child saves.
            Dim ProcResult As ProcResult = RENNONOR.DataLayer.TaxReturn_FEIEExpense.Save(.TaxReturnID, .FEIEExpenseYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

            If ProcResult.Success Then
                ' Refresh any updated table IDs before child saves are processed (saving an invalid id into a child record is a database error).
                .TaxReturnID = ProcResult.ReturnValue
                IsDirty = False
            Else
                ' Only failures that are not validation failures are logged, while the user
                ' message is shown for every failure.
                If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
                MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether or not the save succeeded, so callers can check the row-version
            ' result after a failure.
            _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

            Return ProcResult.Success
        End With
    End Function


End Class
End Namespace
