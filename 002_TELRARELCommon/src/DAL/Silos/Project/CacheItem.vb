' Holds the project ID that keys a cached Project query, on top of the shared framework cache
' item, and turns that ID into the single input parameter for the stored procedure.
Namespace DAL.Silos.Project
Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"

  Private _ProjectID As Integer?
  Public Property ProjectID() As Integer?
    Get
      Return _ProjectID
    End Get
    Set(ByVal value As Integer?)
      _ProjectID = value
    End Set
  End Property


#End Region

#Region "Sql Parameters"

  Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get

      ' A new list and parameter are built on every read, so each command gets its own parameter
      ' object.
      Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          DAL.Helpers.ParameterHelper.CreateParameter("ProjectID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ProjectID)
       }
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      ' Holds the same ProjectID parameter as SQLParameters, in a separate list.
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal ProjectID As Integer?)
    MyBase.New()
    Me.ProjectID = ProjectID
  End Sub
#End Region

End Class
End Namespace
