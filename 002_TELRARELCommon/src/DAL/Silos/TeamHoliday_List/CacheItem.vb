' Adds the holiday year and location keys of one TeamHoliday_List request to the framework
' CacheItem and turns them into the proc's input parameters.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TeamHoliday_List
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property [HolidayYear] As Integer?
    Public Property [LocationID] As Integer?

    ''' <summary>
    ''' Built fresh on every read, HolidayYear first and LocationID second, both Int inputs; a
    ''' Nothing key is passed to CreateParameter as it stands.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("HolidayYear", SqlDbType.Int, ParameterDirection.Input, Me.HolidayYear),
                ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID)
           }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)

            Return result
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(HolidayYear As Integer?, LocationID As Integer?)
        Me.HolidayYear = HolidayYear
        Me.LocationID = LocationID
    End Sub

End Class
End Namespace
