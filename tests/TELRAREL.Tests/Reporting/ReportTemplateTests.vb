Imports TELRAREL.Common.Helpers
Imports Xunit

Namespace Reporting

  ''' <summary>
  ''' First-commit report templates run over the loaded database through the program's own silos,
  ''' rendered by ReportHelper.
  ''' </summary>
  Public Class ReportTemplateTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test replaces the shared
    ''' RENNONOR.DataLayer with a freshly opened service; the connection error becomes the failure
    ''' message.
    ''' </summary>
    Public Sub New()
      Dim service As New TELRAREL.Common.DAL.AppDBService()
      RENNONOR.DataLayer = service
      Assert.True(service.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"), service.DBConnection.ConnectionError)
    End Sub

    <Fact>
    Public Sub ClientTemplate_PdfAndXlsxHoldTheClientsOfTheDatabase()
      ' The client must be saved before rendering, because both the PDF and the workbook are
      ' expected to contain its code.
      Dim saved = RENNONOR.DataLayer.Client.Save(1, Nothing, Nothing, "RPT1", Nothing, "Ann", True, "Report", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
      Assert.True(saved.Success, saved.ExtendedErrorMessage)
      Dim first = "RPT1"

      ' One helper renders the same template twice, once as PDF bytes and once as XLSX bytes.
      Dim helper As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.Client.Excel.Report(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True))
      Using pdf = UglyToad.PdfPig.PdfDocument.Open(helper.RenderAsPDF())
        ' The text of all pages is joined so the caption and code are found whichever page they
        ' fall on.
        Dim text = String.Concat(pdf.GetPages().Select(Function(page) page.Text))
        Assert.Contains("Client Name", text)
        Assert.Contains(first, text)
      End Using
      ' RenderAsXLSX returns bytes, so they are wrapped in a stream for ClosedXML; only the first
      ' worksheet's used cells are searched.
      Using workbook As New ClosedXML.Excel.XLWorkbook(New IO.MemoryStream(helper.RenderAsXLSX("Clients", Nothing)))
        Dim cells = workbook.Worksheet(1).CellsUsed().Select(Function(c) c.GetString()).ToList()
        Assert.Contains("Client Name", cells)
        Assert.Contains(first, cells)
      End Using
    End Sub

    <Fact>
    Public Sub JobManager_Subtype57_RunsTheSQLTimeoutAlertJob()
      Dim jobs = RENNONOR.DataLayer.DBScheduleJob.Get(False)
      Assert.True(jobs.Success, jobs.ExtendedErrorMessage)
      ' First throws if no scheduled job has subtype 57, so the test fails before running
      ' anything.
      Dim jobID = jobs.Data.AsEnumerable.First(Function(r) r.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.DBScheduleJob.Fields.OPERATIONSUBTYPEID) = 57).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.DBScheduleJob.Fields.JOBID)
      Dim result = TELRAREL.Common.Jobs.JobManager.Execute(jobID:=jobID)
      ' The job counts as run only when its result is Completed; otherwise the job's error message
      ' is reported.
      Assert.True(TELRAREL.Common.DAL.Constants.Enums.EventStatus.Completed = result.Result, result.JobErrorMessage)
    End Sub

  End Class

End Namespace
