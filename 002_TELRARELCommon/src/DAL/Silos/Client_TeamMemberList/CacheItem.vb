' Extends Framework.CacheItem with four nullable IDs that both key a cached
' usp_GetClient_TeamMemberList result and supply its stored procedure parameters.
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Client_TeamMemberList
  Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"

    ' CacheControlItems...
    Public Property TeamMemberUID As Integer?
    Public Property NewAdminUID As Integer?
    Public Property NewSalesPersonUID As Integer?
    Public Property NewTaxContactUID As Integer?

    ' SQLParameters...
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' Builds fresh SqlParameter objects on every read, so each command gets its own instances
        ' and current key values are always used.
        Return New List(Of SqlParameter) From {
          Common.DAL.Helpers.ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, Me.TeamMemberUID),
          Common.DAL.Helpers.ParameterHelper.CreateParameter("NewAdminUID", SqlDbType.Int, ParameterDirection.Input, Me.NewAdminUID),
          Common.DAL.Helpers.ParameterHelper.CreateParameter("NewSalesPersonUID", SqlDbType.Int, ParameterDirection.Input, Me.NewSalesPersonUID),
          Common.DAL.Helpers.ParameterHelper.CreateParameter("NewTaxContactUID", SqlDbType.Int, ParameterDirection.Input, Me.NewTaxContactUID)
        }
      End Get
    End Property

    ' LinqParameters...
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Returns a separate list holding a newly built set of the same parameters, so callers may
        ' change it without affecting SQLParameters.
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

#End Region

#Region "New()"

    ''' <summary>
    ''' Leaves all four keys as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(
      ByVal TeamMemberUID As Integer?,
      ByVal NewAdminUID As Integer?,
      ByVal NewSalesPersonUID As Integer?,
      ByVal NewTaxContactUID As Integer?
      )
      Me.TeamMemberUID = TeamMemberUID
      Me.NewAdminUID = NewAdminUID
      Me.NewSalesPersonUID = NewSalesPersonUID
      Me.NewTaxContactUID = NewTaxContactUID
    End Sub


#End Region

  End Class
End Namespace
