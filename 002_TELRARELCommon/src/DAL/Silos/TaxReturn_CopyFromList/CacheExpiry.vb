' Declares a class whose only member is a default constructor.
Namespace DAL.Silos.TaxReturn_CopyFromList
  Public Class CacheExpiry
#Region "New"
    Sub New()
      MyBase.New()
    End Sub
#End Region

  End Class
End Namespace
