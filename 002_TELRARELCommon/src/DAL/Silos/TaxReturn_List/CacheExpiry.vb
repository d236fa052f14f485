' Declares the CacheExpiry class in the TaxReturn_List silo namespace, with no members.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_List

Public Class CacheExpiry

End Class

End Namespace
