Imports RalnoRo
Imports RalnoRo.WinForms

Namespace Currency.List
  ''' <summary>
  ''' Event handlers of the currencies list. The grid only shows the currencies (there is no save), so this
  ''' loads the grid and shows a row's error text.
  ''' </summary>
  Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)
    End Sub

    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      If Not _cfg.IsInitialised OrElse Not Grid_DATA.IsValid() Then _cfg.DataBinder.Refresh_Grid()
    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)
      ' The error button only responds on rows that have the error flag set.
      If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
        WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
      End If
    End Sub

    Public Sub Grid_RefreshControlPermissions(Optional userInteractionType As WinForms.Constants.UserInteractionType = WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
      _cfg.Fields.Grid.ApplyPermissionType()
    End Sub

  End Class
End Namespace
