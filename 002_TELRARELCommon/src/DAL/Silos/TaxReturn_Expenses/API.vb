Namespace DAL.Silos.TaxReturn_Expenses
Partial Public Class API

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


#Region " Members and Properties "

	''' <summary>
	''' Shared by concurrent Get calls. Get removes expired items with TryTake and adds new loads
	''' with Add.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "TaxReturn_Expenses"

#End Region

#Region " CacheExists function "

	''' <summary>
	''' This function returns true if the cache has an entry for the id given.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' Filter on the ID field passed in
			Return (From item In CacheItemList
					Where item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

End Class
End Namespace
