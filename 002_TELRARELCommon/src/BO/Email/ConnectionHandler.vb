Imports log4net

Namespace BO.Email
End Namespace
