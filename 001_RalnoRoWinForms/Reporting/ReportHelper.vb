Namespace Helpers

  ''' <summary>
  ''' Renders an IReport: as PDF, Excel (.xlsx), Word (.docx) or page images, saves or opens the
  ''' file with the system's handler, or prints it. Open and Save return False and set
  ''' ErrorMessage when they fail; the Render functions throw.
  ''' </summary>
  Public Class ReportHelper

    Private ReadOnly _report As IReport
    Private _generated As RalnoRoReport

    Public ReadOnly Property ErrorMessage As String

    Public Sub New(report As IReport)
      _report = report
    End Sub

    ''' <summary>
    ''' The report built by the IReport (built once, on first use).
    ''' </summary>
    Public ReadOnly Property Report As RalnoRoReport
      Get
        If _generated Is Nothing Then _generated = _report.GenerateReport()
        Return _generated
      End Get
    End Property

    Public ReadOnly Property PageType As PageType
      Get
        Return Report.PageType
      End Get
    End Property

    ''' <summary>
    ''' The report's DocumentFileName with the characters a file name cannot hold replaced, plus
    ''' the extension when one is given ("pdf" or ".pdf").
    ''' </summary>
    Public Function SafeDocumentName(Optional extension As String = Nothing) As String
      Dim name = If(_report.DocumentFileName, "Report")
      For Each c In Path.GetInvalidFileNameChars().Concat({"/"c, "\"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c})
        name = name.Replace(c, "_"c)
      Next
      name = name.Trim()
      If name.Length = 0 Then name = "Report"
      If Not String.IsNullOrEmpty(extension) Then name &= If(extension.StartsWith("."), extension, "." & extension)
      Return name
    End Function

#Region "Render"

    Private Shared Function TitleHeader(title As String, subTitle As String) As HeaderProperties
      If String.IsNullOrEmpty(title) AndAlso String.IsNullOrEmpty(subTitle) Then Return Nothing
      Return New HeaderProperties With {.TitleText = title, .SubTitleText = subTitle}
    End Function

    Public Function RenderAsPDF(Optional x As Object = Nothing) As Byte()
      Return RenderPdf(Nothing, Nothing)
    End Function

    Private Function RenderPdf(title As String, subTitle As String) As Byte()
      Using document = New PageRenderer(Report, TitleHeader(title, subTitle)).RenderPdf()
        document.Info.Title = If(_report.DocumentFileName, "")
        Using ms As New MemoryStream()
          document.Save(ms, False)
          Return ms.ToArray()
        End Using
      End Using
    End Function

    Public Function RenderAsXLSX(Optional title As String = Nothing, Optional subTitle As String = Nothing) As Byte()
      Return DocumentWriters.WriteXlsx(Report, SafeDocumentName(), title, subTitle)
    End Function

    Public Function RenderAsDOCX() As Byte()
      Return DocumentWriters.WriteDocx(Report)
    End Function

    ''' <summary>
    ''' Each page as an image (what the ReportViewer shows).
    ''' </summary>
    Public Function RenderAsImages(Optional dpi As Single = 96) As List(Of Bitmap)
      Return New PageRenderer(Report).RenderImages(dpi)
    End Function

#End Region

#Region "Save, open and print"

    ''' <summary>
    ''' Saves the PDF as filePath, or as the safe document name in folder (the temp folder when
    ''' neither is given).
    ''' </summary>
    Public Function SaveAsPDF(Optional folder As String = Nothing, Optional filePath As String = Nothing, Optional x As Object = Nothing) As Boolean
      Return Save(RenderPdfAction(Nothing, Nothing), folder, filePath, "pdf") IsNot Nothing
    End Function

    Public Function SaveAsExcel(Optional folder As String = Nothing, Optional filePath As String = Nothing) As Boolean
      Return Save(Function() RenderAsXLSX(), folder, filePath, "xlsx") IsNot Nothing
    End Function

    Private Function RenderPdfAction(title As String, subTitle As String) As Func(Of Byte())
      Return Function() RenderPdf(title, subTitle)
    End Function

    Private Function Save(render As Func(Of Byte()), folder As String, filePath As String, extension As String) As String
      Try
        _ErrorMessage = Nothing
        If String.IsNullOrEmpty(filePath) Then filePath = Path.Combine(If(folder, Path.GetTempPath()), SafeDocumentName(extension))
        File.WriteAllBytes(filePath, render())
        Return filePath
      Catch ex As Exception
        _ErrorMessage = $"An error occurred while creating '{SafeDocumentName(extension)}': {ex.Message}"
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Writes the workbook to a temp file and opens it with the system's handler for .xlsx.
    ''' </summary>
    Public Function OpenAsExcel(Optional title As String = Nothing, Optional subTitle As String = Nothing) As Boolean
      Return Open(Function() RenderAsXLSX(title, subTitle), "xlsx")
    End Function

    Public Function OpenAsPDF(Optional title As String = Nothing, Optional subTitle As String = Nothing) As Boolean
      Return Open(RenderPdfAction(title, subTitle), "pdf")
    End Function

    Private Function Open(render As Func(Of Byte()), extension As String) As Boolean
      ' Each file gets its own temp folder, so a copy still open in another program is not overwritten.
      Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
      Directory.CreateDirectory(folder)
      Dim filePath = Save(render, folder, Nothing, extension)
      If filePath Is Nothing Then Return False
      Try
        Process.Start(New ProcessStartInfo(filePath) With {.UseShellExecute = True})?.Dispose()
      Catch ex As ComponentModel.Win32Exception
        ' No program is registered for the file type: the file stays in the temp folder.
      End Try
      Return True
    End Function

    Public Sub Print(printerSettings As PrinterSettings)
      Call New PageRenderer(Report).Print(printerSettings, If(_report.DocumentFileName, "Report"))
    End Sub

#End Region

  End Class

End Namespace
