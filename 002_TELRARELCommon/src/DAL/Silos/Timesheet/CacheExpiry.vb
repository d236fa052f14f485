' Empties the read caches of both the Timesheet and Timesheet_List objects reached through
' RENNONOR.DataLayer, so that data changed by a save or delete is queried again.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Timesheet

  Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
    End Sub
    Public Shared Sub ExpireDeleteRelatedCache()
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
    End Sub
  End Class

End Namespace
