' Holds one cached team-role query: the three flag values that key it and the stored-procedure
' parameters built from them, on top of the shared Framework.CacheItem state. API.Get matches
' entries on these flags and passes SQLParameters to the command.
Imports Microsoft.Data

Namespace DAL.Silos.DBUser_TeamRole
	Public Class CacheItem
		Inherits Framework.CacheItem

#Region " Properties "

        Public Property IsAdmin As Boolean
        Public Property IsSalesperson As Boolean
        Public Property IsTaxContact As Boolean

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                ' The list is rebuilt on each read from the current flag values, so changing a
                ' flag after construction changes the next set of parameters.
                Return New List(Of SqlClient.SqlParameter) From
				{
					DAL.Helpers.ParameterHelper.CreateParameter("IsAdmin", SqlDbType.Bit, ParameterDirection.Input, IsAdmin),
					DAL.Helpers.ParameterHelper.CreateParameter("IsSalesperson", SqlDbType.Bit, ParameterDirection.Input, IsSalesperson),
					DAL.Helpers.ParameterHelper.CreateParameter("IsTaxContact", SqlDbType.Bit, ParameterDirection.Input, IsTaxContact)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				' Copies SQLParameters into a separate list the caller may extend.
				Dim parameters As New List(Of SqlClient.SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New()

		End Sub

		Public Sub New(ByVal IsAdmin As Boolean, ByVal IsSalesperson As Boolean, ByVal IsTaxContact As Boolean)
			Me.IsAdmin = IsAdmin
			Me.IsSalesperson = IsSalesperson
			Me.IsTaxContact = IsTaxContact
		End Sub

#End Region

	End Class
End Namespace
