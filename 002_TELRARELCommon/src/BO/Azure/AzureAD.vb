Imports TELRAREL.Common.DAL.Framework.Helpers
Imports log4net
Imports Microsoft.Identity.Client
Imports System.Net.Http
Imports System.Net.Http.Headers

Namespace BO.Azure
End Namespace
