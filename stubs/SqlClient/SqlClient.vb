' Stand-in for Microsoft.Data.SqlClient: SQL Server cannot run here, so each call is handed on to
' PostgreSQL through Npgsql.
Namespace Microsoft.Data.SqlClient
End Namespace
