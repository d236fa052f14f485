Imports log4net
Imports TELRAREL.Common.DAL.Framework

Namespace BO.API.BulkLoad.Helper

End Namespace
