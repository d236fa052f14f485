' Builds the service from one credentials object, handing it to DBConnection and keeping its
' namespace and IsAzure values.
Imports TELRAREL.Common.DAL.AppDBService
Imports TELRAREL.Common.DAL.Framework
Imports System.Text

Namespace DAL
  Partial Public Class AppDBService

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      'Set the database
      DBConnection.AppDbCredentials = appDbCredentials

      ' A Nothing argument passes the assignment above but throws here, on first member access.
      APPNAMESPACE = appDbCredentials.APPNAMESPACE
      IsAzure = appDbCredentials.IsAzure

    End Sub
  End Class
End Namespace
