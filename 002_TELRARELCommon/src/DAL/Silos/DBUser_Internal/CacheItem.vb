Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_Internal
Public Class CacheItem : Inherits Framework.CacheItem

#Region "Properties"
  Public Property DBUserID As System.Nullable(Of Int32)
#End Region

#Region "Collection Properties"
  ''' <summary>
  ''' A new list on every read, so each command gets its own parameter objects; a null DBUserID is
  ''' handed to ParameterHelper unchanged.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, Me.DBUserID)
      }
    End Get
  End Property

  ''' <summary>
  ''' A copy of SQLParameters, holding just the DBUserID parameter.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim linqParams As New List(Of SqlParameter)
      linqParams.AddRange(Me.SQLParameters)
      Return linqParams
    End Get
  End Property
#End Region

#Region "Public Constructors"
  Public Sub New()
  End Sub
#End Region

#Region "Public Constructors"
  Public Sub New(
                  ByVal DBUserID As System.Nullable(Of Int32)
                )

    ' Runs the parameterless constructor first so any setup there also applies here.
    Me.New

    Me.DBUserID = DBUserID
  End Sub
#End Region

End Class
End Namespace
