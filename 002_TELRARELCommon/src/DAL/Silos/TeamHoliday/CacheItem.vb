' Describes one cached team holiday query, holding the optional TeamHolidayID that Get matches
' against and building the stored procedure parameters from that ID.
Imports Microsoft.Data

Namespace DAL.Silos.TeamHoliday
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property TeamHolidayID() As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' A new list and a new parameter are built on every read, so no two callers share
                ' an SqlParameter instance.
                Return New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TeamHolidayID", SqlDbType.Int, ParameterDirection.Input, TeamHolidayID)}
            End Get
        End Property
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _params As New List(Of SqlClient.SqlParameter)
                ' Copies SQLParameters into another new list.
                _params.AddRange(SQLParameters)
                Return _params
            End Get
        End Property

        Public Sub New()
        End Sub
        Public Sub New(TeamHolidayID? As Integer)
            With Me
                .TeamHolidayID = TeamHolidayID
            End With
        End Sub

    End Class
End Namespace
