' Handles events for the exchange rate list screen. After a refresh it sets a flag on Fields from
' a single-row data call. A button handler opens another screen, and grid edits clear a paired
' source ID. Every path returns an ICustomMethodResult, and a failed data call returns an error
' result instead of throwing.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.ParameterSilos
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers


Namespace ExchangeRate.List
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostRefresh() As ICustomMethodResult
        Dim f As Fields = _cfg.Fields

        Dim cache As CacheItem = Helpers.RENNONOR.DataLayer.ExchangeRate_Import.Get()
        If Not cache.Success Then Return New CustomMethodError(cache)
        ' The success check comes first. The single-row check then guards the Rows(0) read below,
        ' returning an error for zero rows or several.
        If Not cache.IsSingleRow Then Return New CustomMethodSingleRowDataError(cache)

        ' Field(Of Boolean) throws if this column holds DBNull.
        f.HasExchangeRateImport = cache.Data.Rows(0).Field(Of Boolean)(ExchangeRate_Import.Fields.HASEXCHANGERATEIMPORT)

        Return New CustomMethodSuccess

    End Function

    Friend Function EDITEXCELIMPORT_EXCHANGERATEBUTTON_PostNav(sender As Object, e As EventArgs, dialogfields As IFields) As ICustomMethodResult
        Dim f As Fields = _cfg.Fields

        Dim spawnparameters = New ExchangeRateImport.Details.SpawnParameters()
        MainForm.OpenScreen(GetType(ExchangeRateImport.Details.Configuration), spawnparameters, False)

        Return New CustomMethodSuccess
    End Function


    Friend Function Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow) As ICustomMethodResult
        Dim f As Fields = _cfg.Fields

        Select Case column.ColumnName
            Case Fields.Grid_Columns.ExchangeRate.ColumnName
                'Clear the source value
                row.Value(Fields.Grid_Columns.ExchangeRateSourceID) = Nothing
            Case Fields.Grid_Columns.TreasuryExchangeRate.ColumnName
                'Clear the source value
                row.Value(Fields.Grid_Columns.TreasuryExchangeRateSourceID) = Nothing
        End Select

        Return New CustomMethodSuccess
    End Function

End Class
End Namespace
