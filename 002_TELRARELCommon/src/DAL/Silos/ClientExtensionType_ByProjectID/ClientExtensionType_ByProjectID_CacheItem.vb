Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.ClientExtensionType_ByProjectID
End Namespace
