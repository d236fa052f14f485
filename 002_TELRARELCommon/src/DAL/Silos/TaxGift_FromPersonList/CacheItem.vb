' Holds the TaxGift_FromPersonList request key, TaxReturnID, on top of the framework cache item
' and turns it into the single stored-procedure parameter. SQLParameters builds a fresh list on
' every read, and LinqParameters returns a separate list holding those same parameters.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Generic

Namespace DAL.Silos.TaxGift_FromPersonList
Public Class CacheItem
  Inherits Framework.CacheItem

  Property TaxReturnID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
      TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim clientParams As New List(Of SqlParameter)
      clientParams.AddRange(SQLParameters)
      Return clientParams
    End Get
  End Property

  Sub New()
  End Sub

  Sub New(TaxReturnID As Integer?)
    Me.TaxReturnID = TaxReturnID
  End Sub

End Class
End Namespace
