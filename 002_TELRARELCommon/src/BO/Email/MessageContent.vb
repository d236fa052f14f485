Imports System.Net.Mail
Imports log4net
Imports MimeKit

Namespace BO.Email
End Namespace
