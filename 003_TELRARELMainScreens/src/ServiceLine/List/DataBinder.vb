Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace ServiceLine.List
  ''' <summary>
  ''' Loads the ServiceLine grid and saves its edited rows, as the exchange rate sources list does.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Kept apart from Grid.IsDirty, which the save and modal logic use; Configuration.Refresh sets
    ''' this to False when the screen aborts.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    ''' <summary>
    ''' Fetches the rows afresh into the Grid_DATA cache, adds the helper columns, merges back any
    ''' rows kept from a failed save, then rebinds the grid. Any failure aborts and closes the
    ''' screen.
    ''' </summary>
    Public Sub Refresh_Grid()
      Dim screenFields As Fields = _cfg.Fields
      Try
        With screenFields
          Grid_DATA.CacheItem = RENNONOR.DataLayer.ServiceLine.[Get]()
        End With
        ' A failed fetch becomes a ScreenDataException, so the catch below closes the screen
        ' instead of binding partial data.
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
        Dim data As DataTable = Grid_DATA.CacheItem.Data
        ' Adding a column with a DefaultValue fills that value into the rows already loaded, so
        ' each fetched row starts valid, not deleted, unchanged and without error.
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        ' Rows that failed to save come back with their error text, so the user can correct them.
        If screenFields.Grid.ErrorData IsNot Nothing Then
          For Each errorDataRow As DataRow In screenFields.Grid.ErrorData.Rows
            Dim gridRowID As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.ServiceLineID.ColumnName)
            ' Rows are matched by ServiceLineID. A matched row, say ID 7, is overwritten in place
            ' with its failed values. A row with no ID, or no match, is inserted at the top.
            ' ErrorData is cloned from Grid.Data in Grid_Save, so the ItemArray copy relies on the
            ' same column order.
            Dim existing = If(gridRowID.HasValue, data.AsEnumerable.FirstOrDefault(Function(r) r.Field(Of Integer?)(Fields.Grid_Columns.ServiceLineID.ColumnName) = gridRowID), Nothing)
            If existing IsNot Nothing Then
              existing.ItemArray = errorDataRow.ItemArray
            Else
              Dim newDataRow As DataRow = data.NewRow
              newDataRow.ItemArray = errorDataRow.ItemArray
              data.Rows.InsertAt(newDataRow, 0)
            End If
          Next
          ' While failed rows are shown, the error button column appears, inserts are blocked, and
          ' the grid stays dirty. That keeps the screen modal with Cancel enabled.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
          screenFields.Grid.IsInsertable = False
          screenFields.Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          screenFields.Grid.IsInsertable = True
          screenFields.Grid.IsDirty = False
        End If
        ' Cleared once merged, so the next reload, for example after Cancel, shows only stored
        ' data.
        screenFields.Grid.ErrorData = Nothing
        screenFields.Grid.RefreshGrid(data)
        screenFields.Grid.ControlPermissions.ApplyPermissionType()
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Sends one save per changed row and records the outcome in the grid's counts. If the grid is
    ''' not dirty, nothing is sent and the counts are not reset.
    ''' </summary>
    Public Function Grid_Save() As Boolean
      Dim screenFields As Fields = _cfg.Fields
      If screenFields.Grid.IsDirty Then
        screenFields.Grid.ResetCounts()
        ' A null HasChanged or IsDeleted compares to Nothing, which Where treats as false. Such
        ' rows, like deleted ones, are not sent.
        For Each changedRow As DataRow In From row As DataRow In screenFields.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row
          Dim saveProc As ProcResult = RENNONOR.DataLayer.ServiceLine.Save(changedRow.Field(Of Integer?)(Silos.ServiceLine.Fields.INHOUSEKPIDAYS), changedRow.Field(Of Integer?)(Silos.ServiceLine.Fields.SERVICELINEID))
          If Not saveProc.Success Then
            If saveProc.IsNotValidation Then MainForm.LogScreenProcResultError(saveProc)
            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveProc.UserErrorMessage)
            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' Clone copies only the schema. ErrorData is created on the first failure, and each
            ' failed row is imported into it.
            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
            screenFields.Grid.ErrorData.ImportRow(changedRow)
            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1
          End If
        Next
      End If
      ' GridSaveButton_Click runs a full Refresh on True. On False it only reloads the grid, so
      ' the failed rows come back.
      Return screenFields.Grid.IsSuccess
    End Function

  End Class
End Namespace
