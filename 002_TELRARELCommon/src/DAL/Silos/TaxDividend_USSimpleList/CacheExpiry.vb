Namespace DAL.Silos.TaxDividend_USSimpleList
    ''' <summary>
    ''' Declares a public class that has no fields, methods or behavior.
    ''' </summary>
    Public Class CacheExpiry

    End Class
End Namespace
