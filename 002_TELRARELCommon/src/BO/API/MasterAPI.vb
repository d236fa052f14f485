Imports TELRAREL.Common.BO.API.ImportFolder
Imports TELRAREL.Common.Helpers
Imports log4net
Imports Newtonsoft.Json

Namespace BO.API

End Namespace
