Imports TELRAREL.Common.BO.Email.ExchangeOnline.OAuth2Util
Imports log4net
Imports Microsoft.Identity.Client
Imports System.Net.Security
Imports System.Security.Authentication.ExtendedProtection
Imports System.Security.Cryptography

Namespace BO.Email.ExchangeOnline
End Namespace
