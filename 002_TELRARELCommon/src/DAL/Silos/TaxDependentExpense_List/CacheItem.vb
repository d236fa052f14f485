' Holds a tax return ID as the only key of a cached result. SQLParameters turns it into the single
' stored-procedure input, and LinqParameters returns a new list with those same entries and adds
' no extra filter criteria.
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data
Namespace DAL.Silos.TaxDependentExpense_List
Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem

  Public Property TaxReturnID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From
        {
          CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)  
        }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim Params As New List(Of SqlClient.SqlParameter)
      Params.AddRange(SQLParameters)
      Return Params
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(
    TaxReturnID As Integer?
  )
    Me.TaxReturnID = TaxReturnID
  End Sub

End Class
End Namespace
