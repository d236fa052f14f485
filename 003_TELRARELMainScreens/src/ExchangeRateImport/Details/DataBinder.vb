Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.ExchangeRateImport.Details.Fields

Namespace ExchangeRateImport.Details
''' <summary>
''' Loads the valid and rejected exchange rate imports into their grids, merges errors from a failed
''' save onto matching rows, and resets the import flags on a freshly shown screen.
''' </summary>
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
#Region " Initialise Control Values "
            ' Change events are held back while the import flags are reset, so the reset does not
            ' trigger handlers as if the user had made an edit.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            ' Only initialise freshly rendered screen values
            If Not _cfg.IsInitialised Then
                .HasExchangeRateImport = False
                .HasInvalidImport = False
                .HasValidImport = False
                .InvalidCount = Nothing
                .ValidCount = Nothing
            End If
            If Not _cfg.IsInitialised Then
                .HasExchangeRateImport = False
            End If
            If Not _cfg.IsInitialised Then
                .HasInvalidImport = False
            End If
            If Not _cfg.IsInitialised Then
                .HasValidImport = False
            End If
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
#End Region '"Initialise Control Values"
            ' Refreshing the controls leaves the screen not dirty, whatever was set before.
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
#Region " Initialise Control Values "
#End Region '"Initialise Control Values"
    End Sub

    ''' <summary>
    ''' Fetches the valid imports and adds the status columns. If a save failed, its error rows are
    ''' laid over the fetched rows, and any error whose row is gone is reported to the user.
    ''' </summary>
    Public Sub Refresh_ExchangeRate_ValidImportGrid()
        With _cfg.Fields
            Try
                ExchangeRate_ValidImportGrid_DATA.CacheItem = RENNONOR.DataLayer.ExchangeRate_ValidImport.Get()
                ' A failed fetch becomes a ScreenDataException, so the first catch can pass on its
                ' parameter text and user message.
                If Not ExchangeRate_ValidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ExchangeRate_ValidImportGrid_DATA.CacheItem)

                .ExchangeRate_ValidImportGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledWrite
                Dim grid As DataTable = ExchangeRate_ValidImportGrid_DATA.CacheItem.Data
                ' The five status columns are added with defaults so every fetched row starts
                ' valid, not deleted, unchanged and error free. Error rows are later copied across
                ' by ItemArray, which is positional, so ErrorData must have this same column
                ' order, status columns last.
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                ' Over-write with error info (only when ErrorData exists)
                If .ExchangeRate_ValidImportGrid.ErrorData IsNot Nothing Then
                    ' Collects errors whose ImportID no longer matches any fetched row, since
                    ' these cannot be shown on the grid.
                    Dim errsNotShown As New List(Of String)
                    For Each er_row In .ExchangeRate_ValidImportGrid.ErrorData.Rows
                        ' A null ImportID marks a row that was never saved, so there is no fetched
                        ' row to match and it is inserted as new.
                        Dim pk_importID As Integer? = CType(er_row, DataRow).Field(Of Integer?)(Fields.ExchangeRate_ValidImportGrid_Columns.ImportID.ColumnName)
                        If pk_importID IsNot Nothing Then
                            ' Overwrite row error info in the grid
                            Dim matches = From row As DataRow In grid.Rows Where row.Field(Of Integer?)(Fields.ExchangeRate_ValidImportGrid_Columns.ImportID.ColumnName) = pk_importID Select row
                            ' Only the first fetched row with the same ImportID takes the error
                            ' row's values. A row whose ImportID is null never matches, because
                            ' the nullable comparison gives Nothing.
                            If Not matches.Any Then
                                ' If not found, accumulate error text for these rows
                                Dim gErrorText As String = CType(er_row, DataRow).Field(Of String)(Fields.ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each entry names the ImportID and keeps the error text from its
                                ' first "*" onward, so the message lists the affected rows one
                                ' after another.
                                errsNotShown.Add(String.Format("{0}: {1}{2}{3}", ExchangeRate_ValidImportGrid_Columns.ImportID.ColumnName, pk_importID, vbNewLine, If(gErrorText.Substring(gErrorText.IndexOf("*"c)) & vbNewLine, "")))
                            Else
                                ' Overwrite the original grid row with the error row.
                                grid.Rows(grid.Rows.IndexOf(matches(0))).ItemArray = (CType(er_row, DataRow)).ItemArray
                            End If
                        Else
                            'for newly added rows insert the row at the top of the grid table
                            Dim newRow = grid.NewRow()
                            ' The values are copied by position, so this needs the same column
                            ' layout as the grid.
                            newRow.ItemArray = (CType(er_row, DataRow)).ItemArray
                            ' Inserting each new row at index 0 reverses their order. For example,
                            ' error rows A then B end up with B above A at the top of the grid.
                            grid.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If errsNotShown.Count > 0 Then
                        'If there are errors on rows that could not be found then inform the user.
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errsNotShown.ToArray)))
                    End If
                    ' Set this grid option if there are errors in the grid
                    If .ExchangeRate_ValidImportGrid.ErrorData.Rows.Count > errsNotShown.Count Then
                        ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledRead
                    Else
                        ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' Set grid's dirty status to ensure handling on concurency checking during saves when there are cascade deletes
                    .ExchangeRate_ValidImportGrid.IsDirty = True
                Else
                    ' Set this grid option if there are no errors in the grid
                    ExchangeRate_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    ' Set this dirty status to reset to not dirty if there are no errors, and cleanup is occuring after a save.
                    .ExchangeRate_ValidImportGrid.IsDirty = False
                End If

                ' ErrorData is cleared once merged, so the next refresh without a failed save does
                ' not reapply old errors and resets the grid to not dirty.
                .ExchangeRate_ValidImportGrid.ErrorData = Nothing
                .ExchangeRate_ValidImportGrid.RefreshGrid(grid)
                ' This runs after the button column's permission is set, so the shown or hidden
                ' state takes effect with this refresh.
                .ExchangeRate_ValidImportGrid.ControlPermissions.ApplyPermissionType()

            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs after either catch, and reports a critical screen error only when the
                ' abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Works the same way as the valid import grid but on the invalid import data. Any change to
    ''' one should be mirrored in the other.
    ''' </summary>
    Public Sub Refresh_ExchangeRate_InvalidImportGrid()
        With _cfg.Fields
            Try
                ExchangeRate_InvalidImportGrid_DATA.CacheItem = RENNONOR.DataLayer.ExchangeRate_InvalidImport.Get()
                If Not ExchangeRate_InvalidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ExchangeRate_InvalidImportGrid_DATA.CacheItem)

                .ExchangeRate_InvalidImportGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledWrite
                Dim grid As DataTable = ExchangeRate_InvalidImportGrid_DATA.CacheItem.Data
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                grid.Columns.Add(New DataColumn(Fields.ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

                ' Over-write with error info (only when ErrorData exists)
                If .ExchangeRate_InvalidImportGrid.ErrorData IsNot Nothing Then
                    Dim errsNotShown As New List(Of String)
                    For Each er_row In .ExchangeRate_InvalidImportGrid.ErrorData.Rows
                        Dim pk_importID As Integer? = CType(er_row, DataRow).Field(Of Integer?)(Fields.ExchangeRate_InvalidImportGrid_Columns.ImportID.ColumnName)
                        If pk_importID IsNot Nothing Then
                            ' Overwrite row error info in the grid
                            Dim matches = From row As DataRow In grid.Rows Where row.Field(Of Integer?)(Fields.ExchangeRate_InvalidImportGrid_Columns.ImportID.ColumnName) = pk_importID Select row
                            If Not matches.Any Then
                                ' If not found, accumulate error text for these rows
                                Dim gErrorText As String = CType(er_row, DataRow).Field(Of String)(Fields.ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errsNotShown.Add(String.Format("{0}: {1}{2}{3}", ExchangeRate_InvalidImportGrid_Columns.ImportID.ColumnName, pk_importID, vbNewLine, If(gErrorText.Substring(gErrorText.IndexOf("*"c)) & vbNewLine, "")))
                            Else
                                ' Overwrite the original grid row with the error row.
                                grid.Rows(grid.Rows.IndexOf(matches(0))).ItemArray = (CType(er_row, DataRow)).ItemArray
                            End If
                        Else
                            'for newly added rows insert the row at the top of the grid table
                            Dim newRow = grid.NewRow()
                            newRow.ItemArray = (CType(er_row, DataRow)).ItemArray
                            grid.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If errsNotShown.Count > 0 Then
                        'If there are errors on rows that could not be found then inform the user.
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errsNotShown.ToArray)))
                    End If
                    ' Set this grid option if there are errors in the grid
                    If .ExchangeRate_InvalidImportGrid.ErrorData.Rows.Count > errsNotShown.Count Then
                        ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledRead
                    Else
                        ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' Set grid's dirty status to ensure handling on concurency checking during saves when there are cascade deletes
                    .ExchangeRate_InvalidImportGrid.IsDirty = True
                Else
                    ' Set this grid option if there are no errors in the grid
                    ExchangeRate_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    ' Set this dirty status to reset to not dirty if there are no errors, and cleanup is occuring after a save.
                    .ExchangeRate_InvalidImportGrid.IsDirty = False
                End If

                .ExchangeRate_InvalidImportGrid.ErrorData = Nothing
                .ExchangeRate_InvalidImportGrid.RefreshGrid(grid)
                .ExchangeRate_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

End Class

End Namespace
