Imports log4net

Namespace BO.API.PayBureau.Helper
End Namespace
