' Holds the input parameter for a client extension type lookup. It extends the framework cache
' item with a nullable ClientExtensionTypeID, which SQLParameters turns into a single Int input
' parameter.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework.CacheItem

Namespace DAL.Silos.ClientExtensionType
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property ClientExtensionTypeID As Integer?
#End Region

#Region "SQL Base Properties"
		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Dim list As New List(Of SqlParameter) From {
					DAL.Helpers.ParameterHelper.CreateParameter("ClientExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, ClientExtensionTypeID)}
				Return list
			End Get
		End Property

		''' <summary>
		''' Builds a new list from SQLParameters on each call, so it currently holds the same single
		''' parameter.
		''' </summary>
		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim list As New List(Of SqlParameter)
				list.AddRange(SQLParameters)
				Return list
			End Get
		End Property
#End Region

#Region "Constructors"
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ClientExtensionTypeID As Integer?)
      MyBase.New()
      Me.ClientExtensionTypeID = ClientExtensionTypeID
    End Sub
#End Region
  End Class
End Namespace
