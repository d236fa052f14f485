Imports System.Net.Http
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Helpers
    ''' <summary>
    ''' The web site and web service addresses of the Config record, and plain calls to the web
    ''' service (used by the jobs that ask the web site to refresh its help text and captions).
    ''' </summary>
    Public Module WebHelper

        ''' <summary>
        ''' The web site address (Config WEBURL) without a trailing "/"; Nothing when Config cannot
        ''' be read.
        ''' </summary>
        Public ReadOnly Property BaseAddress As String
            Get
                Return ConfigText(Config.Fields.WEBURL)
            End Get
        End Property

        ''' <summary>
        ''' GET {Config WEBSERVICEURL}/{controller}/{action}. The response text is returned as
        ''' Information; a failed call or a non-success status is a critical error.
        ''' </summary>
        Public Function GetResult(controller As String, action As String) As JobHelperResult
            Dim serviceAddress As String = ConfigText(Config.Fields.WEBSERVICEURL)
            If String.IsNullOrEmpty(serviceAddress) Then
                Return New JobHelperResult("The web service address (Config WEBSERVICEURL) has not been set")
            End If
            Dim url As String = $"{serviceAddress}/{controller}/{action}"
            Try
                Using client As New HttpClient()
                    Dim response = client.GetAsync(url).Result
                    Dim content As String = response.Content.ReadAsStringAsync().Result
                    If Not response.IsSuccessStatusCode Then
                        Return New JobHelperResult($"An error occurred while calling '{url}': {CInt(response.StatusCode)} {response.ReasonPhrase}{If(String.IsNullOrEmpty(content), "", $"{vbCrLf}{content}")}")
                    End If
                    Return New JobHelperResult(criticalErrorMessage:=Nothing, information:=content)
                End Using
            Catch ex As Exception
                Return New JobHelperResult(ex, $"An error occurred while calling '{url}'")
            End Try
        End Function

        Private Function ConfigText(fieldName As String) As String
            Dim config = RENNONOR.DataLayer.Config.Get(Nothing)
            If Not config.Success OrElse Not config.IsSingleRow Then Return Nothing
            Return config.Data.Rows(0).Field(Of String)(fieldName)?.TrimEnd("/"c)
        End Function

    End Module
End Namespace
