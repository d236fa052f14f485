Imports System.IO
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.FileImportHelper
Imports TELRAREL.Common.Helpers.FileImportHelper.Model
Imports TELRAREL.Main
Imports Xunit

''' <summary>
''' Everyday jobs as a new user walks them on a freshly loaded database, through the data layer the
''' program opens at sign-in (its procedure settings included).
''' </summary>
Public Class Walk1Tests

    Public Sub New()
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
    End Sub

    ''' <summary>
    ''' The Daily Exchange Rates list reads the import summary before a file is chosen; after the
    ''' file is staged the Pending import screen reads it again to count the valid rows and show
    ''' Commit. Committed rows are marked as from a file.
    ''' </summary>
    <Fact>
    Public Sub DailyExchangeRateImport_SummaryCountsTheStagedRowsAndCommitMarksThemFromAFile()
        Dim source = RENNONOR.DataLayer.ExchangeRateSource.Save(Nothing, "Walk " & Guid.NewGuid().ToString("N").Substring(0, 8), True)
        Assert.True(source.Success, source.ExtendedErrorMessage)
        Dim seriesName As String = "EURUSD " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Assert.True(RENNONOR.DataLayer.CurrencySeries.Save(3, Nothing, seriesName, source.ReturnValue).Success)
        Assert.True(RENNONOR.DataLayer.ExchangeRateDateImport_Delete.Execute().Success)
        Assert.False(RENNONOR.DataLayer.ExchangeRateDate_Import.Get().Data.Rows(0).Field(Of Boolean)(Silos.ExchangeRateDate_Import.Fields.HASVALIDIMPORT))

        Dim csvFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllText(csvFile, "Currency Series Name,Exchange Rate Date,Exchange Rate to USD" & vbCrLf &
                                $"{seriesName},2026-05-04,0.9312" & vbCrLf & $"{seriesName},2026-05-05,0.9298" & vbCrLf)
        Try
            ' As CSVImport_ExchangeRateDate's Import: read, stamp the source, bulk copy, validate.
            Dim model As New ImportFileModel(csvFile)
            model.AddColumn("RowNo", Nothing, GetType(Integer), Nothing)
            model.AddColumn("CurrencySeriesName", "Currency Series Name", GetType(String), 25)
            model.AddColumn("ExchangeRateDate", "Exchange Rate Date", GetType(Date), 50)
            model.AddColumn("ExchangeRateToUSD", "Exchange Rate to USD", GetType(Decimal), 25)
            model.AddColumn("IsValid", Nothing, GetType(Boolean), Nothing)
            model.AddColumn("ErrorMessage", Nothing, GetType(String), Nothing)
            Dim helper As New CSVImportHelper(model)
            Assert.True(helper.Import(Function(n, r) New SaveRowResult(Nothing, True)).IsSuccess)
            helper.ImportData.Columns.Add("ExchangeRateSourceID", GetType(Integer))
            For Each r As DataRow In helper.ImportData.Rows
                r.SetField(Of Integer?)("ExchangeRateSourceID", source.ReturnValue)
            Next
            Assert.True(helper.SQLBulkCopy(tableName:="ExchangeRateDateImport").IsSuccess)
            Assert.True(RENNONOR.DataLayer.ExchangeRateDateImport_Validate.Execute().Success)
        Finally
            File.Delete(csvFile)
        End Try

        Dim summary = RENNONOR.DataLayer.ExchangeRateDate_Import.Get().Data.Rows(0)
        Assert.True(summary.Field(Of Boolean)(Silos.ExchangeRateDate_Import.Fields.HASVALIDIMPORT))
        Assert.Equal(2, summary.Field(Of Integer?)(Silos.ExchangeRateDate_Import.Fields.VALIDCOUNT))

        Assert.True(RENNONOR.DataLayer.ExchangeRateDate_Commit.Execute().Success)
        Dim rates = RENNONOR.DataLayer.ExchangeRateDate.Get(3, #2026-05-01#, #2026-05-31#, source.ReturnValue)
        Assert.Equal(2, rates.Data.Rows.Count)
        Assert.All(rates.Data.AsEnumerable(), Sub(r) Assert.True(r.Field(Of Boolean)(Silos.ExchangeRateDate.Fields.ISFILEIMPORT)))
    End Sub

    ''' <summary>
    ''' Project Details > Add Extension saves the type, date and status the editor holds; the
    ''' extension is for its type's tax authority and filed when its status is.
    ''' </summary>
    <Fact>
    Public Sub AddExtension_TakesItsTypesTaxAuthorityAndIsFiledByItsStatus()
        Dim authority = RENNONOR.DataLayer.TaxAuthority.Save(True, Nothing, "Walk " & Guid.NewGuid().ToString("N").Substring(0, 8))
        Assert.True(authority.Success, authority.ExtendedErrorMessage)
        Dim extensionType = RENNONOR.DataLayer.ExtensionType.Save(15, 10, Nothing, "4868 " & Guid.NewGuid().ToString("N").Substring(0, 8), True, authority.ReturnValue, 1)
        Assert.True(extensionType.Success, extensionType.ExtendedErrorMessage)

        Dim saved = RENNONOR.DataLayer.ClientExtensionType.Save(Nothing, #2026-10-15#, 2, extensionType.ReturnValue, 2025, 1)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim row = RENNONOR.DataLayer.ClientExtensionType.Get(saved.ReturnValue).Data.Rows(0)
        Assert.Equal(CInt(authority.ReturnValue), row.Field(Of Integer?)(Silos.ClientExtensionType.Fields.TAXAUTHORITYID))
        Assert.True(row.Field(Of Boolean)(Silos.ClientExtensionType.Fields.ISFILED))
    End Sub
End Class
