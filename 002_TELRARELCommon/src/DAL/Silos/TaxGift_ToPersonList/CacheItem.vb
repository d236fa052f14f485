' Describes one cached result of the gift list procedure: the framework cache entry plus the
' single TaxReturnID input, which is turned into the procedure's parameter list. The Fields module
' names the result columns, each string equal to its own identifier.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxGift_ToPersonList

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Input Parameter
		''' </summary>
		Public Property TaxReturnID As Integer?

		''' <summary>
		''' Collection of SQL parameters ready to run SQL command
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				' A new list and parameter are built on every read, with a Nothing TaxReturnID
				' passed on as-is.
				Return New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
				}
			End Get
		End Property


		' LINQ Parameters Template
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				' Holds exactly the SQL parameters, in a separate list.
				Dim result As New List(Of SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub
	End Class

	Public Module Fields
		''' <summary>
		''' NameOf yields the identifier text, so this value is "TAXGIFTID".
		''' </summary>
		Public TAXGIFTID As String = NameOf(TAXGIFTID)
		Public TAXRETURNID As String = NameOf(TAXRETURNID)
		Public GIFTTOFROMTEXT As String = NameOf(GIFTTOFROMTEXT)
		Public COMPOSITERELATIONSHIPTEXT As String = NameOf(COMPOSITERELATIONSHIPTEXT)
		Public GIFTREASONTEXT As String = NameOf(GIFTREASONTEXT)
		Public TSJTYPENAME As String = NameOf(TSJTYPENAME)
		Public COMPOSITEEXCHANGERATEDATETEXT As String = NameOf(COMPOSITEEXCHANGERATEDATETEXT)
		Public CURRENCYCODE As String = NameOf(CURRENCYCODE)
		Public GIFTAMT As String = NameOf(GIFTAMT)
		Public USDGIFTAMT As String = NameOf(USDGIFTAMT)
		Public GIFTDESC As String = NameOf(GIFTDESC)
		Public GIFTDATE As String = NameOf(GIFTDATE)

	End Module

End Namespace
