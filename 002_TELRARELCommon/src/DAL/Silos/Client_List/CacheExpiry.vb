' Declares an empty CacheExpiry class in the Client_List namespace, without members.
Imports System.Collections.Concurrent
Imports System.Security
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Client_List

Public Class CacheExpiry

End Class

End Namespace
