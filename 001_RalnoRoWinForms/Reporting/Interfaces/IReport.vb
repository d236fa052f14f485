Namespace Interfaces

  ''' <summary>
  ''' A report definition: builds its RalnoRoReport from the data it loaded, and names its document.
  ''' </summary>
  Public Interface IReport

    Function GenerateReport() As Rendering.RalnoRoReport

    ReadOnly Property DocumentFileName As String

  End Interface

  ''' <summary>
  ''' A section that RalnoRoReport.AddSection takes.
  ''' </summary>
  Public Interface IReportSection
  End Interface

End Namespace
