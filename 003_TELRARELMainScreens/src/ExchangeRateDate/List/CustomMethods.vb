' Holds the exchange-rate-date list screen's hooks, all working on the fields of the configuration
' passed to the constructor and each returning a result object. After a refresh, a single-row
' import flag is copied into those fields. A button opens the import details screen. Editing a
' grid row's exchange rate clears that row's source and file-import markers.
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Structures

Namespace ExchangeRateDate.List
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ' Refresh the HasExchangeRateDateImport field
    Friend Function PostRefresh() As Common.Structures.ICustomMethodResult
      Dim f As Fields = _cfg.Fields

      Dim cache As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate_Import.Get()
      ' A failed cache read or a result that is not a single row ends the hook with an error
      ' result.
      If Not cache.Success Then Return New CustomMethodError(cache, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\ExchangeRateDate.List\CustomMethods.vb", "PostRefresh")
      If Not cache.IsSingleRow Then Return New CustomMethodSingleRowDataError(cache, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Custom\ExchangeRateDate.List\CustomMethods.vb", "PostRefresh")

      ' Row 0 is read only after both checks above have passed.
      f.HasExchangeRateDateImport = cache.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.ExchangeRateDate_Import.Fields.HASEXCHANGERATEDATEIMPORT)

      Return New CustomMethodSuccess()
    End Function

    Friend Function EDITCSVIMPORT_EXCHANGERATEDATEBUTTON_PostNav(ByVal sender As Object, ByVal e As EventArgs, ByVal dialogfields As IFields) As Common.Structures.ICustomMethodResult
      Dim f As Fields = _cfg.Fields
      ' Each press opens the details screen with a fresh set of spawn parameters.
      My.Forms.MainForm.OpenScreen(GetType(ExchangeRateDateImport.Details.Configuration), New ExchangeRateDateImport.Details.SpawnParameters(), False)
      Return New CustomMethodSuccess()
    End Function


    Friend Function Grid_CellValueChanged(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Common.Structures.ICustomMethodResult

      Dim f As Fields = _cfg.Fields

      ' Only edits to the ExchangeRate column reset the row's source ID to Nothing and
      ' IsFileImport to False; other columns leave the row unchanged.
      If column.ColumnName = Fields.Grid_Columns.ExchangeRate.ColumnName Then
        row.Value(Fields.Grid_Columns.ExchangeRateSourceID) = Nothing
        row.Value(Fields.Grid_Columns.IsFileImport) = False
      End If

      Return New CustomMethodSuccess()
    End Function
  End Class
End Namespace
