' Declares the nullable TaxReturnID that the SimpleList API matches cached items on.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDependent_SimpleList
Partial Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property TaxReturnID() As System.Nullable(Of Integer)
#End Region

End Class
End Namespace
