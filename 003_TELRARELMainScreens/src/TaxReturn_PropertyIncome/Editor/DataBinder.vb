' Binds the property-income screen of a tax return to its data layer. RefreshControls loads the
' return record and the yes/no answer list into SCREENDATA and fills the fields from them.
' Refresh_Grid loads the return's property rows and merges in error rows kept on the grid from an
' earlier attempt. Main_PreSave and Main_Save check and store the combo selection. Every method
' works through the shared _cfg.Fields, whose TaxReturnID is set by RefreshControls and Main_Save
' and read by the grid refresh and the save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TaxReturn_PropertyIncome.Editor

    Public Class DataBinder
        Implements IDataBinder, IGridDataBinder
        ''' <summary>
        ''' Shared screen configuration holding the field values, spawn parameters and abort state
        ''' that every method here reads or updates.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub


        ''' <summary>
        ''' Throws ScreenDataException if the fetch fails or does not return exactly one row. With
        ''' no TaxReturnID the cache is set to Nothing, so every later read from it must be guarded
        ''' by a TaxReturnID check.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID IsNot Nothing Then
                    Dim screenCacheItem = RENNONOR.DataLayer.TaxReturn_PropertyIncome.Get(.TaxReturnID)
                    If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem)
                    If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True)
                    SCREENDATA.CacheItem = screenCacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub


        Public Sub RefreshControls() Implements IDataBinder.RefreshControls
            With _cfg.Fields
                ' Suppression stays on while fields are set in code; the Finally turns it off
                ' again even when a load throws.
                WFSV.IsSuppressEvents = True
                Try

                ' Only on first display are the fields cleared and the ID taken from the spawn
                ' parameters; later refreshes keep the current TaxReturnID, such as the one
                ' assigned by Main_Save.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .HasTaxProperty = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .PropertyIncomeYNAnswerIDComboBox.SelectedValue = Nothing

                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                LoadScreenData()

                ' Leaving here skips filling the fields and also skips the IsDirty reset below,
                ' which runs only after a full refresh.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each read repeats the ID guard because CacheItem is Nothing when there is no ID.
                If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_PropertyIncome.Fields.CLIENTID, True)
                If .TaxReturnID IsNot Nothing Then .HasTaxProperty = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_PropertyIncome.Fields.HASTAXPROPERTY, True)
                If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_PropertyIncome.Fields.ISNOTVALIDNATIONALITY, True)
                If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_PropertyIncome.Fields.TAXRETURNSTATUSID_ISFINAL, True)

                ' The answer list is loaded whether or not there is an ID, so the combo has
                ' choices for a return with no stored record too.
                SCREENDATA.PropertyIncomeYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
                If Not SCREENDATA.PropertyIncomeYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PropertyIncomeYNAnswerIDComboBox_CACHEITEM)
                .PropertyIncomeYNAnswerIDComboBox.Initialize(SCREENDATA.PropertyIncomeYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                ' The selection is applied only after Initialize has supplied the id and name
                ' fields of the list.
                If .TaxReturnID IsNot Nothing Then .PropertyIncomeYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_PropertyIncome.Fields.PROPERTYINCOMEYNANSWERID, True)


                Finally
                WFSV.IsSuppressEvents = False
                End Try

                ' A thrown exception skips this line, so IsDirty keeps its previous value after a
                ' failed refresh.
                IsDirty = False
            End With
        End Sub


        Public Sub SetControlInitialValues() Implements IDataBinder.SetControlInitialValues
        End Sub


        Public Sub Refresh_Grid() Implements IGridDataBinder.Refresh_Grid
            Try
                With _cfg.Fields
                    ' Without an ID the grid is hidden at design level and no rows are fetched.
                    If .TaxReturnID Is Nothing Then
                        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

                    Else
                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxProperty_GridList.Get(.TaxReturnID)
                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Show

                        Dim dt As DataTable = Grid_DATA.CacheItem.Data
                        ' Bookkeeping columns are added with defaults, so each fetched row starts
                        ' valid, not deleted, unchanged and without error. ItemArray copies below
                        ' go by position, so ErrorData rows must have this same column layout.
                        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .Grid.ErrorData IsNot Nothing Then
                            ' Need to update the existing grid rows for the returned errors
                            Dim gridErrorRowsMissing_List As New List(Of String)
                            ' Each error row is matched to a fetched row by TaxPropertyID; a null
                            ' key marks a row that has no stored record.
                            For Each row As DataRow In .Grid.ErrorData.Rows
                                ' Get the row from the original table...
                                Dim errRowPrimKey = row.Field(Of Integer?)(Fields.Grid_Columns.TaxPropertyID.ColumnName)
                                If errRowPrimKey IsNot Nothing Then
                                    Dim rowsFound As IEnumerable(Of DataRow) = From r In dt.Rows.Cast(Of DataRow) Where r.Field(Of Integer?)(Fields.Grid_Columns.TaxPropertyID.ColumnName) = errRowPrimKey
                                    If Not rowsFound.Any Then
                                        ' The row may have been deleted by another user - report and ignore
                                        Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' The report keeps the key and the error text from its
                                        ' first "*" onward, for one message after the loop.
                                        gridErrorRowsMissing_List.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TaxPropertyID.ColumnName, errRowPrimKey, vbCrLf, String.Format("{0}{1}", errorText.Substring(errorText.IndexOf("*")), vbCrLf) & ""))

                                    Else
                                        ' Replace the original row with the new row details
                                        dt.Rows(dt.Rows.IndexOf(rowsFound(0))).ItemArray = row.ItemArray

                                    End If

                                Else
                                    ' This is a new row and has been flagged for insert due to error
                                    Dim newRow As DataRow = dt.NewRow()
                                    newRow.ItemArray = row.ItemArray
                                    ' Unsaved rows are inserted at the top of the table, ahead of
                                    ' the fetched rows.
                                    dt.Rows.InsertAt(newRow, 0)

                                End If
                            Next

                            If gridErrorRowsMissing_List.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, gridErrorRowsMissing_List.ToArray)))

                            ' The error button shows if at least one error row reached the grid.
                            ' For example, 3 error rows with 1 unmatched gives 3 > 1, so it shows;
                            ' 2 rows both unmatched gives 2 > 2 false, so it is hidden. Rows with
                            ' a null key are inserted and count as placed.
                            If .Grid.ErrorData.Rows.Count > gridErrorRowsMissing_List.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Show
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                            End If
                            ' Merged error rows count as unsaved changes, so the grid is flagged
                            ' dirty.
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                            .Grid.IsDirty = False
                        End If
                        ' Cleared so that a later refresh does not merge the same errors again.
                        .Grid.ErrorData = Nothing

                        .Grid.RefreshGrid(dt)
                        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Show
                    End If
                    ' Runs in both branches, so the hidden or shown design setting takes effect.
                    .Grid.ControlPermissions.ApplyPermissionType()

                End With

            Catch sdx As ScreenDataException
                ' Failures are passed to SetAbortAndClose instead of being thrown. The Finally
                ' then reports a critical error whenever the abort state is set, even if it was
                ' already set before this call.
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Messages would be collected in the list and shown together. The list here stays empty,
        ''' so this always returns True and shows nothing.
        ''' </summary>
        Public Function Main_PreSave() As Boolean Implements IDataBinder.Main_PreSave
            With _cfg.Fields


                Dim messagelist As New List(Of String)

                If messagelist.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, messagelist))

                Return (messagelist.Count = 0)
            End With
        End Function


        Public Function Main_Save() As Boolean Implements IDataBinder.Main_Save
            With _cfg.Fields
                ' Passes the current ID, which may be Nothing, together with the selected answer.
                Dim procResult = RENNONOR.DataLayer.TaxReturn_PropertyIncome.Save(.TaxReturnID, .PropertyIncomeYNAnswerIDComboBox.SelectedValue)
                If procResult.Success Then
                    ' The returned value becomes the screen's ID, so a save made without an ID
                    ' leaves the screen pointing at the saved record.
                    .TaxReturnID = procResult.ReturnValue
                    IsDirty = False
                Else

                    ' Only failures that are not validation failures are logged; the user message
                    ' is shown in both cases.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' The row-version flag is copied after both successful and failed saves.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function


    End Class

End Namespace
