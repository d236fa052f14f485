' Describes one cached result of usp_GetTaxInterest_NonUSList, keyed by an optional TaxReturnID.
' API.Get reuses a cached item only when ExactMatch accepts its TaxReturnID; otherwise it sends
' that value as the procedure's one parameter.
Imports TELRAREL.Common.DAL.Helpers


Namespace DAL.Silos.TaxInterest_NonUSList
  Public Class CacheExpiry
    
  End Class
  
  <System.diagnostics.codeanalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
    Public Property TaxReturnID As Integer?
    
    ''' <summary>
    ''' Built anew on each read and holding just the TaxReturnID input parameter; LinqParameters is
    ''' a copy of this list.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
          }
      End Get
    End Property
    
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        With result
          .AddRange(SQLParameters)
        End With

        Return result
      End Get
    End Property
    
    Public Sub New()
    End Sub
    
    Public Sub New(ByVal TaxReturnID As Integer?)  
      Me.TaxReturnID = TaxReturnID
    End Sub
    
  End Class
End Namespace
