' Holds the key and SQL parameters for one cached report fetch, built on the shared framework
' cache item. TaxReturnID is the only cache key and the only procedure parameter. Each read of
' SQLParameters creates new SqlParameter objects, so separate commands never share one.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.TaxReturn_FrontloadChecklistReport
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim prms As New List(Of SqlParameter)
            prms.AddRange(SQLParameters)
            Return prms
        End Get
    End Property

    ''' <summary>
    ''' Leaves TaxReturnID as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)

        Me.TaxReturnID = TaxReturnID

    End Sub

End Class
End Namespace
