Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxAlimony_PaidList
Public Class CacheItem : Inherits Framework.CacheItem
    ''' <summary> Mandatory parameter for all caches </summary>
    Property TaxReturnID As Integer?

    ''' <summary>
    ''' Built anew on each read, so Parameters and the command never hold the same list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter(NameOf(TaxReturnID), SqlDbType.Int, ParameterDirection.Input, [TaxReturnID])}
        End Get
    End Property

    ''' <summary>
    ''' Holds only TaxReturnID; this cache has no filter flags, so one entry serves every caller.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lp As New List(Of SqlParameter)
            lp.AddRange(SQLParameters)
            Return lp
        End Get
    End Property

    Public Sub New()
        ' *** Just required in the case of CacheItem being used as a collection in Linq queries
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

End Class
End Namespace
