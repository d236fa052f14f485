' Holds a cached filing method result; usp_GetFilingMethod takes no arguments, so both parameter
' lists are always empty.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.FilingMethod

Public Class CacheItem
  Inherits Framework.CacheItem

  ''' <summary>
  ''' Empty, so the procedure runs with no parameters and every cached entry fits every request.
  ''' </summary>
  Public Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter)
    End Get
  End Property

  Public Overloads ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

End Class
End Namespace
