' Contract for sending import or export requests asynchronously, each yielding an IXResponse when
' its task completes.
Imports TELRAREL.Common.Helpers.CCHAxcess.Models

Namespace Helpers.CCHAxcess.Services
    Public Interface IIRSImportExportService

        Function Import(request As ImportRequest) As Task(Of IXResponse)
        Function Export(request As ExportRequest) As Task(Of IXResponse)

    End Interface
End Namespace
