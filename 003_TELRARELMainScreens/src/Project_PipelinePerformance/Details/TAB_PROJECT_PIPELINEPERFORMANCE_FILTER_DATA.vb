' Holds the cache item for the pipeline performance tab's in-house KPI status filter. IsValid
' requires the item only while that combo box is editable. It fails, clearing the item, when the
' KPIStatus cache no longer holds it or it has expired.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Project_PipelinePerformance.Details
Module TAB_PROJECT_PIPELINEPERFORMANCE_FILTER_DATA

   Public Property InHouseKPIStatusID_CACHEITEM As CacheItem

   Public Function IsValid(fields As Fields) As Boolean
      If fields.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
         If InHouseKPIStatusID_CACHEITEM Is Nothing Then Return False
         If DataLayer.KPIStatus.CacheExists(InHouseKPIStatusID_CACHEITEM.CacheItemID) = False Or InHouseKPIStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            InHouseKPIStatusID_CACHEITEM = Nothing
            Return False
         End If
      End If
      Return True
   End Function

End Module
End Namespace
