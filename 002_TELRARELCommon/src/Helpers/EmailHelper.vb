' Provides an email job result whose permanent-error flag comes from the text of its critical
' error message, plus two attachment types that carry the bytes to send. EmailReportAttachment
' renders an IReport through ReportHelper in its constructor, so its byte data and file name are
' set as soon as the object exists. EmailAttachment simply holds a file name and raw content.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures

Namespace Helpers
    Public Class EmailHelperResult
        Inherits JobHelperResult

        ''' <summary>
        ''' True when the critical error message contains one of four fixed delivery-failure
        ''' phrases, matched without regard to letter case. For example, a message containing
        ''' "UNROUTEABLE ADDRESS" yields True, and a message with none of the phrases yields False.
        ''' </summary>
        Public ReadOnly Property IsPermanentError As Boolean
            Get
                If ContainsIgnoringCase(CriticalErrorMessage, "Unrouteable address") Then
                    Return True
                ElseIf ContainsIgnoringCase(CriticalErrorMessage, "No such domain at this location") Then
                    Return True
                ElseIf ContainsIgnoringCase(CriticalErrorMessage, "single label domains not accepted") Then
                    Return True
                ElseIf ContainsIgnoringCase(CriticalErrorMessage, "This recipient has been blacklisted") Then
                    Return True
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each constructor passes its arguments in order to the matching JobHelperResult
        ''' constructor, and adds Nothing as a final argument where the base takes one more. A
        ''' result can therefore be built from plain values, a CacheItem, a ProcResult or another
        ''' JobHelperResult.
        ''' </summary>
        Public Sub New(Optional criticalErrorMessage As String = Nothing, Optional information As String = Nothing, Optional returnResult As Boolean = False, Optional returnValue As Integer? = Nothing, Optional customErrorPrefix As String = Nothing)
            MyBase.New(criticalErrorMessage, information, returnResult, returnValue, customErrorPrefix)
        End Sub

        Public Sub New(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional customErrorPrefix As String = Nothing)
            MyBase.New(cacheItem, isSingleRowDataError, isEmptyDataError, customErrorPrefix, Nothing)
        End Sub

        Public Sub New(procResult As ProcResult, Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing)
            MyBase.New(procResult, customErrorPrefix, customValidationPrefix, Nothing)
        End Sub

        Public Sub New(jobHelperResult As JobHelperResult, customErrorPrefix As String)
            MyBase.New(jobHelperResult, customErrorPrefix, Nothing)
        End Sub
    End Class

    Public Class EmailReportAttachment
        ''' <summary>
        ''' The lowercased member name, such as "xlsx", is what the constructor passes to
        ''' SafeDocumentName to build FileName.
        ''' </summary>
        Public Enum FileTypeOption
            PDF = 0
            XLSX = 1
            DOCX = 2
        End Enum

        Public Property Report As IReport
        Public Property FileName As String
        Public Property FileType As FileTypeOption
        Public Property ByteData As Byte()

        ''' <summary>
        ''' Rendering happens here, so construction does the full render work and can throw. The
        ''' chosen type selects DOCX, XLSX or PDF rendering, and PDF rendering is passed Nothing.
        ''' </summary>
        Public Sub New(report As IReport, fileType As FileTypeOption)
            Me.Report = report
            Me.FileType = fileType
            Dim rh As New ReportHelper(report)
            If fileType = FileTypeOption.DOCX Then
                Me.ByteData = rh.RenderAsDOCX()
            ElseIf fileType = FileTypeOption.XLSX Then
                Me.ByteData = rh.RenderAsXLSX()
            ElseIf fileType = FileTypeOption.PDF Then
                Me.ByteData = rh.RenderAsPDF(Nothing)
            End If

            ' A value outside the three enum members leaves ByteData as Nothing, so it raises the
            ' same exception as a render that returned nothing.
            If Me.ByteData Is Nothing Then
                Throw New Exception("The rendered report is empty")
            End If

            Me.FileName = rh.SafeDocumentName(fileType.ToString.ToLower)
        End Sub

        ''' <summary>
        ''' Each read wraps ByteData in a new stream positioned at zero, so readers do not affect
        ''' each other. The caller owns the stream and disposes it.
        ''' </summary>
        Public ReadOnly Property MemoryStream As IO.MemoryStream
            Get
                Return New IO.MemoryStream(ByteData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Attachment supplied as ready-made bytes, with no rendering step.
    ''' </summary>
    Public Class EmailAttachment
        Public Property FileName As String
        Public Property Content As Byte()
    End Class
End Namespace
