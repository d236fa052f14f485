Imports System.Net.Security
Imports System.Net.Sockets
Imports TELRAREL.Common.BO.Email.ConnectionHandler
Imports log4net
Imports MailKit.Security

Namespace BO.Email
End Namespace
