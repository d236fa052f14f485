Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectQuality_ByAssessorList
''' <summary>
''' Request filters for the by-assessor procedure. The two dates also serve as the cache key
''' compared in API.Get.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Property DateFrom As Date?
    Property DateTo As Date?

    ''' <summary>
    ''' Builds new parameter objects on every read, so each caller gets its own instances.
    ''' SqlDbType.Date sends only the date part.
    ''' </summary>
    ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim x As New List(Of SqlClient.SqlParameter)
            x.AddRange(
                New List(Of SqlClient.SqlParameter) From {
                    CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom),
                    CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo)
                 })
            Return x

        End Get
    End Property

    ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            ' return a list of parameters that will filter the result set in the cache
            Dim x As New List(Of SqlClient.SqlParameter)

            ' start with a copy of all the procedure parameters. Only the linq parameters
            ' will be matched on. 
            x.AddRange(Me.SQLParameters)

            REM don't remove non linq parameters here or you wont get the right cache on re-requests
            REM for non linq parameters to match on. return a full list

            Return x
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?)
        With Me
            .DateFrom = DateFrom
            .DateTo = DateTo
        End With
    End Sub

End Class
End Namespace
