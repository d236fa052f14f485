' Loads one tax return's non-US employment stock option settings from the data layer into the
' shared configuration fields, and loads its stock option rows into the screen's grid.
' RefreshControls first calls LoadScreenData to fill SCREENDATA.CacheItem, then copies single
' values from that cache into _cfg.Fields with events suppressed. Refresh_Grid fills
' Grid_DATA.CacheItem, adds bookkeeping columns, and merges any pending Grid.ErrorData rows before
' handing the table to the grid. Both paths depend on _cfg.Fields.TaxReturnID: without it, nothing
' is read and the grid is hidden.
Imports System.Collections.Generic
Imports System.Data.DataTable
Imports System.Data.DataRow
Imports System.Data.Odbc
Imports System.Linq
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_NonUSEmploymentStockOption.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared configuration whose Fields, initialisation flag and abort state every method here
        ''' reads or writes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared after RefreshControls reloads the fields, so the screen starts out unchanged.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fills SCREENDATA.CacheItem for the current TaxReturnID, which RefreshControls reads
        ''' straight afterwards.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                'screen data
                If .TaxReturnID IsNot Nothing Then
                    ' A failed call and a result with other than exactly one row both raise
                    ' ScreenDataException, so the cache only ever holds a single-row result.
                    Dim data = RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.Get(.TaxReturnID)
                    If Not data.Success Then Throw New ScreenDataException(data)
                    If Not data.IsSingleRow Then Throw New ScreenDataException(data, True)
                    SCREENDATA.CacheItem = data
                Else
                    ' With no tax return there is nothing to load, so the cache is emptied rather
                    ' than left holding a previous return's row.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Reloads the screen fields from storage and leaves the binder clean.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Field assignments below would otherwise raise change events; suppression is
                ' lifted again on both the early-exit and the normal path.
                WFSV.IsSuppressEvents = True

                ' On the first refresh only, the fields are reset and TaxReturnID is taken from
                ' the spawn parameters, so LoadScreenData knows which return to fetch.
                If Not _cfg.IsInitialised Then
                    .HasTaxEmploymentStockOption_NonUS = False
                    .IsNotValidNationality = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                LoadScreenData()

                ' When the configuration is flagged to abort, the cache is not read at all.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each read is guarded by TaxReturnID, because LoadScreenData leaves the cache as
                ' Nothing when there is no ID.
                If .TaxReturnID IsNot Nothing Then
                    .HasTaxEmploymentStockOption_NonUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmploymentStockOption.Fields.HASTAXEMPLOYMENTSTOCKOPTION_NONUS, True)
                End If

                If .TaxReturnID IsNot Nothing Then
                    .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmploymentStockOption.Fields.ISNOTVALIDNATIONALITY, True)
                End If

                If .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmploymentStockOption.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If

                If .TaxReturnID IsNot Nothing Then
                    ' Read as Integer? so VersionNo can stay empty rather than becoming zero.
                    .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmploymentStockOption.Fields.VERSIONNO, True)
                End If

                WFSV.IsSuppressEvents = False

                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Loads the stock option list for the grid, overlays rows carried in Grid.ErrorData, and
        ''' sets the grid's visibility; any failure flags the screen to abort.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try
                    If .TaxReturnID IsNot Nothing Then

                        Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.Get(.TaxReturnID)
                        If Not Grid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(Grid_DATA.CacheItem)
                        End If

                        'turn write-permissions on grid prior to refreshing values on the grid
                        'the permissions are put back to their defaults at the end of this process.
                        .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Write

                        ' Columns are added directly to the cached result's table, which is then
                        ' handed to the grid.
                        Dim retVal As DataTable = Grid_DATA.CacheItem.Data

                        'add error & delete columns to control grid's underlying datatable
                        retVal.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        retVal.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        retVal.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        retVal.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        retVal.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .Grid.ErrorData IsNot Nothing Then

                            Dim nonMatchingDeletedRows As New List(Of String)
                            For Each row As DataRow In .Grid.ErrorData.Rows
                                ' Error rows carry the same key column as the grid, which is how
                                ' they are matched back to loaded rows.
                                Dim primaryKeyValue = row.Field(Of Integer?)(Fields.Grid_Columns.TaxEmploymentStockOptionID.ColumnName) 'replace the primary key column with primary key of the control's grid
                                If primaryKeyValue IsNot Nothing Then
                                    ' Collects loaded rows whose key equals the error row's key;
                                    ' at most the first match is used below.
                                    Dim dRow = retVal.Rows.Cast(Of DataRow)().Select(Function(row2 As DataRow) row2).Where(Function(row3) row3.Field(Of Integer?)(Fields.Grid_Columns.TaxEmploymentStockOptionID.ColumnName) = primaryKeyValue).Select(Function(row4) row4)
                                    If Not dRow.Any Then
                                        'data for rows that could not be located on the grid are combined into a single message and displayed in a message box
                                        Dim ErrText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Each unmatched row adds its key plus its error text from
                                        ' the first "*" onward to the summary shown in one message
                                        ' box.
                                        nonMatchingDeletedRows.Add($"{Fields.Grid_Columns.TaxEmploymentStockOptionID.ColumnName}: {primaryKeyValue}{vbNewLine}{If(ErrText.Substring(ErrText.IndexOf("*"c)) & vbNewLine, "")}")
                                    Else
                                        'row still exists on grid, so replace the data in the grid's row with the data containing the error information
                                        retVal.Rows(retVal.Rows.IndexOf(dRow(0))).ItemArray = row.ItemArray
                                    End If
                                Else
                                    'append error rows that cannot utilise existing grid rows to the start of the datatable, marked with an error flag
                                    Dim newRow As DataRow = retVal.NewRow
                                    newRow.ItemArray = row.ItemArray
                                    ' Inserting at index 0 puts keyless rows at the top in reverse
                                    ' order: error rows A then B end up as B, A, then the loaded
                                    ' rows.
                                    retVal.Rows.InsertAt(newRow, 0)
                                End If
                            Next
                            If nonMatchingDeletedRows.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, nonMatchingDeletedRows.ToArray)}")
                            End If
                            ' Keyless and matched rows both count as shown, e.g. 3 error rows with
                            ' 1 unmatched gives 3 > 1, so the error button column stays visible.
                            If .Grid.ErrorData.Rows.Count > nonMatchingDeletedRows.Count Then
                                'at least one existing error in grid contains an error that needs to be shown
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                            Else
                                'no errors that needed to be shown were found,so the error column can be hidden
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
                            End If
                            ' The grid is marked dirty whenever error rows were merged in.
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
                            .Grid.IsDirty = False
                        End If

                        ' Cleared so a later refresh does not merge the same errors again.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(retVal)

                        'restore the write permissions on grid
                        .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
                    Else
                        ' Without a tax return there are no rows to show, so the grid is hidden.
                        .Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
                    End If
                    ' The permission changes above take effect only when applied here.
                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
                    ' ScreenDataException carries its parameter text and user message into the
                    ' abort state; any other exception is recorded as is.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Runs on every path, so an abort flagged here or earlier always reaches the
                    ' main form's critical-error handling.
                    If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

    End Class
End Namespace
