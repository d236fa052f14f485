' Drives the exchange rate import review screen. After initialise and after refresh, it reloads a
' one-row import summary from the data layer into the field flags and counts, and rewrites the two
' tab captions. Commit and cancel each ask for confirmation, run data layer procedures in a fixed
' order, and close the screen only if every step succeeds. A row button in the invalid grid shows
' that row's stored error message.
Imports System.Data
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos

Namespace ExchangeRateImport.Details

Public Class CustomMethods
   Inherits RalnoRo.WinForms.Base.CustomMethods

   Private ReadOnly _cfg As Configuration

   Friend Sub New(config As Configuration)
      _cfg = config
   End Sub

   ''' <summary>
   ''' The refresh runs first so that HasInvalidImport is current before the tab choice. If the
   ''' refresh fails, its error is returned and no tab is changed.
   ''' </summary>
   Friend Function PostInitialise() As ICustomMethodResult

      With _cfg.Fields

         Dim result = RefreshUnboundControls()
         If result.HasError Then
            Return result
         End If

         'Invalid rows screen
         If .HasInvalidImport Then
            _cfg.Fields.Tabs.SelectTab($"ExchangeRate_InvalidImport")
         End If

      End With

      Return New CustomMethodSuccess()

   End Function

   Friend Function PostRefresh() As ICustomMethodResult

      With _cfg.Fields
         Return RefreshUnboundControls()
      End With

   End Function

   ''' <summary>
   ''' The message shown is the ErrorMessage column of the clicked row, converted with CStr.
   ''' </summary>
   Friend Function ExchangeRate_InvalidImportGrid_ViewErrorMessageButton_Click(sender As Object, row As GridRow) As ICustomMethodResult

      With _cfg.Fields

         MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ExchangeRate_InvalidImportGrid_Columns.ErrorMessage)), True)

      End With

      Return New CustomMethodSuccess()

   End Function

   ''' <summary>
   ''' The prompt counts the valid grid's rows, e.g. 12 rows gives "add or update 12 Annual Exchange
   ''' Rate(s)". Any answer but Yes cancels with nothing written. The commit runs before the
   ''' temp-table delete. If the commit fails, the imported rows stay. If the delete fails after a
   ''' successful commit, the rates stay committed and the screen stays open.
   ''' </summary>
   Friend Function CommitImportButton_PreNav(sender As Object, e As System.EventArgs) As ICustomMethodResult

      With _cfg.Fields

         Dim messageBoxResult = MessageBoxHelper.ShowYesNo(
            $"Are you sure you want to add or update {.ExchangeRate_ValidImportGrid.Data.Rows.Count} Annual Exchange Rate(s)?",
            False
         )
         If messageBoxResult <> DialogResult.Yes Then
            Return New CustomMethodCancel()
         End If

         ' Commit the annual exchange rate(s) to the database
         Dim exchangeRate_CommitResult = RENNONOR.DataLayer.ExchangeRate_Commit.Execute()
         If Not exchangeRate_CommitResult.Success Then
            Return New CustomMethodError($"An error occurred while adding / updating Annual Exchange Rate(s):{vbNewLine}{vbNewLine}{exchangeRate_CommitResult.ErrorMessage}")
         End If

         ' Delete the annual exchange rate(s) imported from the temp table
         Dim exchangeRateImport_DeleteResult = RENNONOR.DataLayer.ExchangeRateImport_Delete.Execute()
         If Not exchangeRateImport_DeleteResult.Success Then
            Return New CustomMethodError(exchangeRateImport_DeleteResult)
         End If

         MainForm.CloseScreen(_cfg)

      End With

      Return New CustomMethodSuccess()

   End Function

   ''' <summary>
   ''' Deletes the imported rows without committing anything, then closes the screen. If the delete
   ''' fails, the screen stays open.
   ''' </summary>
   Friend Function CancelImportButton_PreNav(sender As Object, e As System.EventArgs) As ICustomMethodResult

      With _cfg.Fields

         Dim messageBoxResult = MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False)
         If messageBoxResult <> DialogResult.Yes Then
            Return New CustomMethodCancel()
         End If

         Dim procResult = RENNONOR.DataLayer.ExchangeRateImport_Delete.Execute()
         If Not procResult.Success Then
            Return New CustomMethodError(procResult)
         End If

         MainForm.CloseScreen(_cfg)

      End With

      Return New CustomMethodSuccess()

   End Function

   ''' <summary>
   ''' The summary must be exactly one row, otherwise a single-row error is returned and no field
   ''' changes. The counts are nullable, so a missing count leaves an empty caption, e.g. "Valid
   ''' Rows ()".
   ''' </summary>
   Private Function RefreshUnboundControls() As ICustomMethodResult

      With _cfg.Fields

         Dim result = RENNONOR.DataLayer.ExchangeRate_Import.Get()
         If Not result.Success Then
            Return New CustomMethodError(result)
         End If
         If Not result.IsSingleRow Then
            Return New CustomMethodSingleRowDataError(result)
         End If

         .HasExchangeRateImport = result.Data.Rows(0).Field(Of Boolean)(ExchangeRate_Import.Fields.HasExchangeRateImport)
         .HasInvalidImport = result.Data.Rows(0).Field(Of Boolean)(ExchangeRate_Import.Fields.HasInvalidImport)
         .HasValidImport = result.Data.Rows(0).Field(Of Boolean)(ExchangeRate_Import.Fields.HasValidImport)

         .InvalidCount = result.Data.Rows(0).Field(Of Integer?)(ExchangeRate_Import.Fields.InvalidCount)
         .ValidCount = result.Data.Rows(0).Field(Of Integer?)(ExchangeRate_Import.Fields.ValidCount)

         .Tabs.SetCaption("ExchangeRate_ValidImport", $"Valid Rows ({ .ValidCount})")
         .Tabs.SetCaption("ExchangeRate_InvalidImport", $"Invalid Rows ({ .InvalidCount})")

      End With

      Return New CustomMethodSuccess()

   End Function

End Class

End Namespace
