Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace ExchangeRateSource.List
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)

        '   Init Screen Configuration Container
        _cfg = configuration

    End Sub

    ''' <summary>
    ''' EXECUTE database fetch; refresh grid with data
    ''' </summary>
    ''' <remarks>All UI data binding will occur in this function</remarks>
    Public Sub Refresh_Grid()

        '   Get fields collection for this screen
        Dim screenFields As Fields = _cfg.Fields

        Try

            '   Get the "cached" DataItems for Grid Data (this is where they are declared/cached)
            Grid_DATA.CacheItem = RENNONOR.DataLayer.ExchangeRateSource.[Get](False)

            ' A failed fetch is handled by the ScreenDataException handler, which passes on the
            ' user error message.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)

            '   Set read-only permission
            screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            '   Bind grid to data - new data before binding
            Dim data As DataTable = Grid_DATA.CacheItem.Data


            '   Add "virtual" columns (system thereafter responsible for data, acting as unbound columns)
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' Rows already in the table take each column's DefaultValue when it is added, so
            ' loaded rows start valid, not deleted, unchanged and error-free. These five columns
            ' and their order also shape the error data that Grid_Save clones, and the ItemArray
            ' copies below rely on that layout.
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '   See if there are existing errors; if so, re-load them 
            If screenFields.Grid.ErrorData IsNot Nothing Then

                '   Errors whose grid row no longer exists
                Dim unmatchedErrors As New List(Of String)

                '   Loop through existing errored grid rows
                For Each errorDataRow As DataRow In screenFields.Grid.ErrorData.Rows

                    ' A restored error row with no ID is an item that was never saved. It cannot
                    ' be matched to the database list, so it is kept as a new row.
                    Dim gridRowID As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.ExchangeRateSourceID.ColumnName)

                    '   If grid ID present (check directly for ID field), try to find the data row
                    If gridRowID.HasValue Then

                        '   Try to find the original data row
                        Dim existingDataRow = From row As DataRow In DirectCast(data.Rows(), IEnumerable)
                                              Where row.Field(Of Integer?)(Fields.Grid_Columns.ExchangeRateSourceID.ColumnName) = gridRowID
                                              Select row

                        ' The row's ID is gone from the fresh list, so its error cannot be shown
                        ' on the grid and is reported in the message box instead.
                        If Not existingDataRow.Any Then
                            '   Add to the list of unmatched errors
                            Dim errorText As String = errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Only the part of the error text from the first "*" onward goes into
                            ' the message.
                            unmatchedErrors.Add(Fields.Grid_Columns.ExchangeRateSourceID.ColumnName & ": " & gridRowID &
                                                vbCrLf & (errorText.Substring(errorText.IndexOf("*"c)) + vbCrLf) & "")
                        Else
                            '   Update the original row with the errored row (to reload the error info)
                            data.Rows(data.Rows.IndexOf(existingDataRow(0))).ItemArray = errorDataRow.ItemArray
                        End If
                    Else
                        '   Else - new data item - preserve
                        Dim newDataRow As DataRow = data.NewRow
                        ' The restored row keeps its HASCHANGED, ISDELETED and error values, so
                        ' the next save picks it up again.
                        newDataRow.ItemArray = errorDataRow.ItemArray
                        ' Unsaved new rows are placed at the top of the grid.
                        data.Rows.InsertAt(newDataRow, 0)
                    End If

                Next

                '   If any unmatched (to display in a message box)
                If unmatchedErrors.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." &
                                                                     vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, unmatchedErrors.ToArray()))

                End If

                '   At the end, if any errored rows are shown on the grid, show the error button
                If screenFields.Grid.ErrorData.Rows.Count > unmatchedErrors.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

                ' The grid stays dirty so the next save retries the restored rows. Inserting is
                ' blocked while those errors are on show.
                screenFields.Grid.IsInsertable = False
                screenFields.Grid.IsDirty = True

            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                screenFields.Grid.IsInsertable = True
                screenFields.Grid.IsDirty = False
            End If
            ' The error data has been used here, so it is cleared. Grid_Save then starts a fresh
            ' collection on its next failure.
            screenFields.Grid.ErrorData = Nothing

            '   Assign the grid data source
            screenFields.Grid.RefreshGrid(data)

            '   Set the permissions level
            screenFields.Grid.ControlPermissions.ApplyPermissionType()


        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' Both handlers set the abort flag, so any failure above ends in the critical-error
            ' path.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Saves the grid when it is dirty: deletions first, then changes. Failed rows get their error text
    ''' and are kept as error data.
    ''' </summary>
    ''' <returns>False if any save failed</returns>
    Public Function Grid_Save() As Boolean


        '   Get fields collection for this screen
        Dim screenFields As Fields = _cfg.Fields

        '   if grid has changed on this user input operation, save grid
        If screenFields.Grid.IsDirty Then

            '   Reset the error counts
            screenFields.Grid.ResetCounts()

            '   Delete all rows from the grid that are marked for deletion
            For Each deletedRow As DataRow In From row As DataRow In screenFields.Grid.Data
                                              Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True
                                              Select row

                '   Execute the physical sproc deletion
                Dim saveProc As ProcResult = RENNONOR.DataLayer.ExchangeRateSource.[Delete](deletedRow.Field(Of Integer?)(Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID))

                '   If the deletion failed
                If Not saveProc.Success Then

                    '   Log business and system errors
                    If saveProc.IsNotValidation Then
                        ' Validation failures are not logged; they appear only as the row's error
                        ' text.
                        MainForm.LogScreenProcResultError(saveProc)
                    End If

                    '   Set the row's error text and flag
                    deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveProc.UserErrorMessage)
                    deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                    '   Add to the errored data rows
                    If screenFields.Grid.ErrorData Is Nothing Then
                        ' Clone copies the schema only. The error text and flag must be set before
                        ' ImportRow, because ImportRow copies the row's values at that moment.
                        screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
                    End If

                    screenFields.Grid.ErrorData.ImportRow(deletedRow)

                    ' The counts feed IsSuccess. They are reset only when the grid is dirty, so a
                    ' save of a clean grid returns the result of the previous save.
                    screenFields.Grid.ErrorCount += 1
                Else
                    screenFields.Grid.SuccessCount += 1
                End If

            Next

            '   Loop through each data row for CHANGES 
            For Each changedRow As DataRow In From row As DataRow In screenFields.Grid.Data
                                              Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso
                                              row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False
                                              Select row

                ' A row with no ID is passed as Nothing. A null ISFILEIMPORT is saved as False.
                Dim saveProc As ProcResult = RENNONOR.DataLayer.ExchangeRateSource.Save(changedRow.Field(Of Integer?)(Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID), changedRow.Field(Of String)(Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME), changedRow.Field(Of Boolean?)(Silos.ExchangeRateSource.Fields.ISFILEIMPORT).GetValueOrDefault())

                If Not saveProc.Success Then

                    '   Log business and system errors
                    If saveProc.IsNotValidation Then
                        MainForm.LogScreenProcResultError(saveProc)
                    End If

                    '   Set the row's error text and flag
                    changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveProc.UserErrorMessage)
                    changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                    '   Add to the errored data rows
                    If screenFields.Grid.ErrorData Is Nothing Then
                        screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
                    End If

                    screenFields.Grid.ErrorData.ImportRow(changedRow)

                    screenFields.Grid.ErrorCount += 1
                Else
                    screenFields.Grid.SuccessCount += 1
                End If

            Next

        End If

        ' False when any delete or save in this pass failed.
        Return screenFields.Grid.IsSuccess

    End Function

End Class
End Namespace
