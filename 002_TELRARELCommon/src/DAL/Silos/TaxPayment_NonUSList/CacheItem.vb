' Cache entry for one usp_GetTaxPayment_NonUSList result, built on Framework.CacheItem and matched
' by its nullable TaxReturnID.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPayment_NonUSList

Public Class CacheItem : Inherits Framework.CacheItem

  Public Property TaxReturnID As Integer?

  ''' <summary>
  ''' Rebuilt on every read, so each caller gets new SqlParameter objects that can join a fresh
  ''' command.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)

      parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

      Return parameters
    End Get
  End Property

  ''' <summary>
  ''' Holds the same parameters as SQLParameters, in a new list.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim linqParameterList As New List(Of SqlParameter)

      linqParameterList.AddRange(SQLParameters)

      Return linqParameterList
    End Get
  End Property

  Sub New()

  End Sub

  Sub New(
    TaxReturnID As Integer?
  )
    Me.TaxReturnID = TaxReturnID
  End Sub

End Class

End Namespace
