' Supplies the custom steps the import details screen calls. After initialise and refresh it
' reloads the import summary row into the shared Fields and the tab captions. For commit and
' cancel it confirms with the user, runs the data layer procedures and closes the screen. Results
' are returned as ICustomMethodResult objects, and BusinessLogic uses them to decide whether to
' show a message and navigate. BusinessLogic.GetState reads the flags set here, so state computed
' before a refresh uses the previous values.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace ExchangeRateDateImport.Details

Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration
    
    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#Region "Methods Called By The Screen (To Implement Custom Logic)"
    Friend Function PostInitialise() As ICustomMethodResult
        With _cfg.Fields
            Dim refreshData As ICustomMethodResult = RefreshUnboundControls()
            If refreshData.HasError Then
                'an error has occurred
                Return refreshData
            End If
            
            ' The screen opens on the invalid tab whenever invalid rows exist; otherwise the tab
            ' selection is left as it is.
            If .HasInvalidImport Then
                _cfg.Fields.Tabs.SelectTab("ExchangeRateDate_InvalidImport")
            End If
            
            Return New CustomMethodSuccess()
        End With
    End Function

    Friend Function PostRefresh() As ICustomMethodResult
        With _cfg.Fields
            Return Me.RefreshUnboundControls()
        End With
    End Function

    Friend Function ExchangeRateDate_InvalidImportGrid_ViewErrorMessageButton_Click(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
        With _cfg.Fields
            ' Shows the row's ErrorMessage column value in a message box and then reports success.
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ExchangeRateDate_InvalidImportGrid_Columns.ErrorMessage)), True)
            Return New CustomMethodSuccess()
        End With
    End Function
    
    ''' <summary>
    ''' The confirmation quotes the number of rows loaded in the valid grid, for example "add 25
    ''' Daily Exchange Rate(s)?" for 25 rows, and any answer other than Yes returns a cancel result.
    ''' The commit runs before the import is deleted. A commit failure returns with the import
    ''' untouched, while a delete failure is reported after the commit has already gone through.
    ''' </summary>
    Friend Function CommitImportButton_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
        With _cfg.Fields
            'Escape: Cancel Form
            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to add {1} Daily Exchange Rate(s)?{0}{0}Have you checked that the data for all currencies is being quoted as Currency to US$ on a MULTIPLY basis?", vbNewLine, .ExchangeRateDate_ValidImportGrid.Data.Rows.Count), False) <> DialogResult.Yes Then
                'Their answer was NO so we should cancel
                Return New CustomMethodCancel()
            End If
            
            Dim commitResult As DAL.Framework.ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate_Commit.Execute()
            If Not commitResult.Success Then
                Return New CustomMethodError(String.Format("{1} adding Daily Exchange Rate(s):{0}{0}{2}", vbNewLine, "An error occurred while", commitResult.ErrorMessage))
            End If
            
            Dim deleteResult As DAL.Framework.ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute()
            If Not deleteResult.Success Then
                Return New CustomMethodError(deleteResult)
            End If
            
            ' The screen is closed here, before BusinessLogic opens the list screen on a
            ' successful result.
            RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
            Return New CustomMethodSuccess()
        End With
    End Function
    
    Friend Function CancelImportButton_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
        With _cfg.Fields
            'Escape: Cancel Form
            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes Then
                'Their answer was NO so we should cancel
                Return New CustomMethodCancel()
            End If
            
            ' Cancel only deletes the pending import; nothing is committed.
            Dim lp As DAL.Framework.ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute()
            If Not lp.Success Then
                Return New CustomMethodError(lp)
            End If
            
            RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
            Return New CustomMethodSuccess()
        End With
    End Function

#End Region 'Methods Called By The Screen (To Implement Custom Logic)
    
#Region "Utility Methods"
    ''' <summary>
    ''' Reads the import summary, which must come back as a single row, into the Fields flags and
    ''' counts, then captions the tabs with the counts. For example, a ValidCount of 12 gives "Valid
    ''' Rows (12)". The counts are nullable, and a missing count leaves the brackets empty.
    ''' </summary>
    private Function RefreshUnboundControls() As ICustomMethodResult
        With _cfg.Fields
            Dim cachedData As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate_Import.Get()
            If Not cachedData.Success Then
                Return New CustomMethodError(cachedData)
            End If

            If Not cachedData.IsSingleRow Then
                Return New CustomMethodSingleRowDataError(cachedData)
            End If

            .HasExchangeRateDateImport = cachedData.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ExchangeRateDate_Import.Fields.HASEXCHANGERATEDATEIMPORT)
            .HasInvalidImport = cachedData.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ExchangeRateDate_Import.Fields.HASINVALIDIMPORT)
            .HasValidImport = cachedData.Data.Rows(0).Field(Of Boolean)(DAL.Silos.ExchangeRateDate_Import.Fields.HASVALIDIMPORT)
            .InvalidCount = cachedData.Data.Rows(0).Field(Of Integer?)(DAL.Silos.ExchangeRateDate_Import.Fields.INVALIDCOUNT)
            .ValidCount = cachedData.Data.Rows(0).Field(Of Integer?)(DAL.Silos.ExchangeRateDate_Import.Fields.VALIDCOUNT)
            
            .Tabs.SetCaption("ExchangeRateDate_ValidImport", String.Format("Valid Rows ({0})", .ValidCount))
            .Tabs.SetCaption("ExchangeRateDate_InvalidImport", String.Format("Invalid Rows ({0})", .InvalidCount))

            Return New CustomMethodSuccess()
        End With
    End Function
#End Region 'Utility Methods

End Class

End Namespace
