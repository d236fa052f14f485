Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Currency.List
  ''' <summary>
  ''' Loads the Currency grid, as the exchange rate sources list does.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Refresh_Grid does not set this; Configuration clears it when a refresh aborts the screen.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
      Dim screenFields As Fields = _cfg.Fields
      Try
        With screenFields
          ' BusinessLogic calls Refresh_Grid again only when the screen is not yet initialised or
          ' Grid_DATA.IsValid fails, so this cached result is reused until then.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.Currency.[Get]()
        End With
        ' A failed load throws, and the catch below marks the screen to abort and close.
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
        Dim data As DataTable = Grid_DATA.CacheItem.Data
        ' These state columns are not in the loaded data; their defaults mark each row as valid,
        ' not deleted, unchanged and error-free.
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        ' The error button is hidden because this list has no save that could produce error rows.
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        screenFields.Grid.IsDirty = False
        ' ErrorData and IsDirty are cleared so no failed rows or pending changes carry over from
        ' an earlier load.
        screenFields.Grid.ErrorData = Nothing
        screenFields.Grid.RefreshGrid(data)
        screenFields.Grid.ControlPermissions.ApplyPermissionType()
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Either catch sets the abort flag, so any failure during the load ends in
        ' ScreenCriticalError.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

  End Class
End Namespace
