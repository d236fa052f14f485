Imports log4net
Imports TELRAREL.Common.DAL.Framework

Namespace BO.API.ImportFolder.Helper

End Namespace
