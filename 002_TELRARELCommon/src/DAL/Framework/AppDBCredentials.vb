' Carries one application database's connection details: server names, database, login, an
' optional ID and an Azure-hosting flag.
Namespace DAL.Framework
Public Class AppDBCredentials
    Public Property DatabaseID As Integer?
    Public Property APPNAMESPACE As String
    Public Property Server As String
    Public Property ServerShortName As String
    Public Property Database As String
    Public Property UserName As String
    Public Property Password As String
    Public Property IsAzure As Boolean
End Class
End Namespace
