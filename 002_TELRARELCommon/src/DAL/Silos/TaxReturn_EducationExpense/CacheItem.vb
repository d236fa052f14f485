' Cache entry keyed by an optional TaxReturnID, which the parameterless constructor leaves unset.
Namespace DAL.Silos.TaxReturn_EducationExpense
Partial Public Class CacheItem
	Inherits TELRAREL.Common.DAL.Framework.CacheItem


#Region " Constructor "

	Public Sub New()

	End Sub


	Public Sub New(TaxReturnID As Integer?)
		Me.TaxReturnID = TaxReturnID


	End Sub

#End Region


End Class
End Namespace
