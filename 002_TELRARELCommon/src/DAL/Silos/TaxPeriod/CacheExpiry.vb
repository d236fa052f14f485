' Declares an empty CacheExpiry class in the TaxPeriod namespace, with no members.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPeriod
Public Class CacheExpiry
End Class
End Namespace
