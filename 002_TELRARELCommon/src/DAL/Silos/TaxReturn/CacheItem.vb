' Keeps an optional tax return key for a cache entry and turns it into a single input parameter
' named TaxReturnID, built fresh on every property read.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim c As New List(Of SqlParameter)
        c.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        Return c
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim c As New List(Of SqlParameter)
        ' Returns the same parameter set as SQLParameters, in a new list that callers can extend.
        c.AddRange(SQLParameters)
        Return c
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

  End Class

End Namespace
