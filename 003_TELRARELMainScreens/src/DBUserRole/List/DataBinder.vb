' Moves role data between the data layer and the grid. Refresh_Grid fetches every role into
' Grid_DATA's cache, adds the bookkeeping columns, merges back the rows that failed the last save
' and hands the table to the grid. Grid_Save sends each changed, undeleted row to the data layer
' and copies failures into Grid.ErrorData. Because of that, the next Refresh_Grid shows those rows
' with their error text. The two methods share the grid's ErrorData, counts and dirty flag.
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Namespace DBUserRole.List
    Public Class DataBinder

        ' =============================================================================
        ' DIM's
        ' =============================================================================

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty() As Boolean = False 'Purpose is for marking the screen as Dirty 

        ' =============================================================================
        ' INIT
        ' =============================================================================

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

        End Sub

        ' =============================================================================
        ' GRIDS
        ' =============================================================================

        Public Sub Refresh_Grid()

            With _cfg.Fields

                Try


                    Grid_DATA.CacheItem = RENNONOR.DataLayer.DBUserRole.Get()
                    ' A failed fetch becomes a ScreenDataException, which the catch below turns
                    ' into abort-and-close.
                    If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)


                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    ' The fetched table gets five extra columns. Fetched rows default to valid,
                    ' unchanged, not deleted and error-free with empty text; Grid_IsValid and
                    ' Grid_Save read these columns.
                    Dim grid_table = Grid_DATA.CacheItem.Data


                    'error columns
                    grid_table.Columns.Add(New DataColumn(.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    grid_table.Columns.Add(New DataColumn(.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    grid_table.Columns.Add(New DataColumn(.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    grid_table.Columns.Add(New DataColumn(.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    grid_table.Columns.Add(New DataColumn(.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Grid_Save fills ErrorData with failed rows, so this branch runs on the
                    ' reload that follows a save with errors.
                    If .Grid.ErrorData IsNot Nothing Then
                        Dim errorRows As New List(Of String)
                        For Each errorRow As DataRow In .Grid.ErrorData.Rows
                            Dim identifier As Integer? = errorRow.Field(Of Integer?)(.Grid_Columns.UserRoleID.ColumnName)
                            If identifier IsNot Nothing Then
                                ' The error row is matched to a fetched row by UserRoleID. No match
                                ' means the record is no longer in the list.
                                Dim rows = From row As DataRow In grid_table.Rows Where row.Field(Of Integer?)(.Grid_Columns.UserRoleID.ColumnName) = identifier Select row
                                If Not rows.Any Then
                                    Dim message = errorRow.Field(Of String)(.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Unmatched errors are listed instead of placed. Each entry
                                    ' holds the id column's name, the id, a line break and the
                                    ' message from its first '*' onward.
                                    errorRows.Add(String.Format("{0}: {1}{2}{3}", .Grid_Columns.UserRoleID.ColumnName, identifier, vbCrLf, message.Substring(message.IndexOf("*"c)) + vbCrLf))
                                Else
                                    ' The whole fetched row is overwritten by the failed row, so
                                    ' the user's edits and error flag replace the database values.
                                    grid_table.Rows(grid_table.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                ' Rows with no id, such as unsaved new records, are put at the top
                                ' of the grid.
                                Dim row As DataRow = grid_table.NewRow
                                row.ItemArray = errorRow.ItemArray
                                ' Each id-less row goes to index 0, so failed rows A then B end up
                                ' in the order B, A at the top.
                                grid_table.Rows.InsertAt(row, 0)
                            End If
                        Next
                        If errorRows.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorRows.ToArray())), False)

                        ' The error button column shows when at least one failed row was placed on
                        ' the grid. For example, 3 error rows with 1 unmatched give 3 > 1, so the
                        ' column is visible, while 2 of 2 unmatched hide it.
                        If .Grid.ErrorData.Rows.Count > errorRows.Count Then
                            .Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
                        Else
                            .Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                        End If

                        .Grid.IsInsertable = False
                        ' While errors are shown, new rows are blocked and the grid stays dirty,
                        ' so Cancel remains enabled and the next Refresh reloads the grid.
                        .Grid.IsDirty = True
                    Else
                        .Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                        .Grid.IsInsertable = True
                        .Grid.IsDirty = False
                    End If
                    ' ErrorData is used once; clearing it makes the next reload show plain data.
                    .Grid.ErrorData = Nothing

                    .Grid.RefreshGrid(grid_table, Nothing)

                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch eex As Structures.ScreenDataException

                    _cfg.SetAbortAndClose(eex, eex.Message, eex.ParameterText, eex.UserErrorMessage)

                Catch ex As Exception

                    _cfg.SetAbortAndClose(ex)

                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

                End Try

            End With

        End Sub

        ' =============================================================================
        ' SAVE
        ' =============================================================================

        ''' <summary>
        ''' Saves the new and renamed roles one row at a time; a failed row keeps its error text and
        ''' is merged back by Refresh_Grid. Returns Grid.IsSuccess.
        ''' </summary>
        Public Function Grid_Save() As Boolean

            With _cfg.Fields

                ' With no pending edits, nothing is sent and the last IsSuccess is returned.
                If Not .Grid.IsDirty Then Return .Grid.IsSuccess

                ' The counts are reset so that ErrorCount and SuccessCount describe this save
                ' only.
                .Grid.ResetCounts()

                ' Only rows flagged as changed and not flagged as deleted are saved.
                For Each changedRow As DataRow In From cr In .Grid.Data Where cr.Field(Of Boolean?)(.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not cr.Field(Of Boolean?)(.Grid_Columns.COLUMN_ISDELETED.ColumnName)

                    ' A new row has no UserRoleID and goes to Save as Nothing; an empty IsClient
                    ' is sent as False.
                    Dim procResult = RENNONOR.DataLayer.DBUserRole.Save(changedRow.Field(Of Integer?)(DAL.Silos.DBUserRole.Fields.USERROLEID),
                                                                          changedRow.Field(Of String)(DAL.Silos.DBUserRole.Fields.USERROLENAME),
                                                                          If(changedRow.Field(Of Boolean?)(DAL.Silos.DBUserRole.Fields.ISCLIENT), False))

                    If Not procResult.Success Then
                        ' Only non-validation failures are logged, but every failure is marked on
                        ' its row and copied to ErrorData.
                        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                        changedRow.SetField(.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
                        changedRow.SetField(.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' The first failure creates ErrorData as a Clone of the grid table, which
                        ' copies its columns but no rows. ImportRow therefore keeps the layout
                        ' that Refresh_Grid's ItemArray copy expects.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(changedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If

                Next

                Return .Grid.IsSuccess

            End With

        End Function

    End Class
End Namespace
