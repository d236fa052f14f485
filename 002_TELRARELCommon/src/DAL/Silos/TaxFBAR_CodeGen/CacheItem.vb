' Extends the framework cache item with the nullable TaxReturnID that API.Get matches cached items
' on and sends as the procedure's only parameter.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxFBAR_CodeGen
Public Class CacheItem
  Inherits Framework.CacheItem

#Region " Fields "
  Public Property TaxReturnID As Integer?
#End Region

#Region " Properties "
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim ParameterList As New List(Of SqlClient.SqlParameter)
      ' Built afresh on every read, so each caller receives its own SqlParameter object.
      ParameterList.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
      Return ParameterList
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim ParameterList As New List(Of SqlClient.SqlParameter)
      ' Copies SQLParameters, so it holds the same single parameter in a new list.
      ParameterList.AddRange(SQLParameters)
      Return ParameterList
    End Get
  End Property
#End Region

#Region " Constructor "
  Public Sub New()
    'Required where selecting a single record using a unique ID
  End Sub
  Public Sub New(ByVal TaxReturnID As Integer?)
    Me.TaxReturnID = TaxReturnID
  End Sub
#End Region

End Class
End Namespace
