Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxStateFiling_List
#Disable Warning IDE1006
  ''' <summary>
  ''' Cache entry for TaxStateFiling_List results, keyed by TaxReturnID, which API.Get compares when
  ''' reusing entries.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem
    Private _TaxReturnID As Integer?
    Property TaxReturnID() As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
      End Set
    End Property
    ''' <summary>
    ''' NameOf keeps the parameter name equal to the property name; a fresh single-item list is
    ''' built on each read.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim newParameters = New List(Of SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter(NameOf(TaxReturnID), SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
        }
        Return newParameters
      End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim newParameters = New List(Of SqlParameter)()
        newParameters.AddRange(SQLParameters)
        Return newParameters
      End Get
    End Property
    Sub New()

    End Sub
    ''' <summary>
    ''' Represents cached data
    ''' </summary>
    ''' <param name="TaxReturnID"></param>
    Sub New(TaxReturnID As Integer?)
      ' Sets the cache key. Nothing stays Nothing and becomes the procedure's TaxReturnID
      ' argument.
      Me.TaxReturnID = TaxReturnID
    End Sub
  End Class
  ''' <summary>
  ''' Upper-case column names expected in the TaxStateFiling_List result table.
  ''' </summary>
  Public Module Fields
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXSTATEFILINGID As String = "TAXSTATEFILINGID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USSTATECODE As String = "USSTATECODE"
  End Module
#Enable Warning IDE1006
End Namespace
