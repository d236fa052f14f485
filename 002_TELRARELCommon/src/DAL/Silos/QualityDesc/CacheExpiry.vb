Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.QualityDesc
''' <summary>
''' Empties whole caches whose results depend on quality descriptions, so the next Get on each one
''' reloads from the database. Save and Delete call these methods from their Finally blocks, so they
''' run after failed changes too.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clear removes every entry, filtered or not, instead of searching for entries the saved row
    ''' affects. That costs a reload but cannot leave a stale filtered copy behind. A new proc whose
    ''' results depend on QualityDesc is not covered until it is added to this list.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' VERY IMPORTANT - this code will vary depending on how 
        '                  your GetProc is called elsewhere in
        '                  the Linq-driven app.
        ' NB - Consider calling GetProcCollection.CacheItemList.Clear() 
        '      instead of  GetProcCollection.CacheItemList.TryTake(item)
        '      (it's more concise and you get the garbage collection bonus
        '       of de-referenced items and their inc data/stored proc
        '       results.  The only drawback, is more complex Linq rebinding.

        ' TURN OFF references to any clear event below that relies on
        '    an event that is no longer convered in your RENNONOR.
        '    (in a Linq-driven app, Property Name changes (to RENNONOR) should 
        '    be applied to all references to it, so schema changes
        '    should not be impacted)

        '#################################################################################################
        '#################################################################################################
        ' NB - This code requires some manual intervention.
        '      e.g. the code will not have automatic visibility of events
        '           associated with other tables.  For example, when saving
        '           a Project, if you decided you want to expire GetProjectAudit
        '           results, that cache would not automatically expire unless
        '           you exapnd the code below to do so.
        '#################################################################################################
        '#################################################################################################
        RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()             ' Will also remove Filtered caches
        ' Set together with clearing the Count cache, so the menu count is flagged for refresh
        ' after the change.
        Helpers.RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()             ' Will also remove Filtered caches
        ' Also empties the QualityDesc cache held by the data layer, so a changed description is
        ' not served from memory on the next Get.
        RENNONOR.DataLayer.QualityDesc.CacheItemList.Clear()             ' Will also remove Filtered caches
        '#################################################################################################
        '#################################################################################################
        '#################################################################################################


    End Sub

    ''' <summary>
    ''' Clears the same caches as ExpireSaveRelatedCache, because a delete invalidates the same
    ''' results as a save. When one list changes, the other must be changed to match.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' VERY IMPORTANT - this code will vary depending on how 
        '                  your GetProc is called elsewhere in
        '                  the Linq-driven app.
        ' NB - Consider calling GetProcCollection.CacheItemList.Clear() 
        '      instead of  GetProcCollection.CacheItemList.TryTake(item)
        '      (it's more concise and you get the garbage collection bonus
        '       of de-referenced items and their inc data/stored proc
        '       results.  The only drawback, is more complex Linq rebinding.

        ' TURN OFF references to any clear event below that relies on
        '    an event that is no longer convered in your RENNONOR.
        '    (in a Linq-driven app, Property Name changes (to RENNONOR) should 
        '    be applied to all references to it, so schema changes
        '    should not be impacted)
        '#################################################################################################
        RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()             ' Will also remove Filtered caches
        Helpers.RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()             ' Will also remove Filtered caches
        RENNONOR.DataLayer.QualityDesc.CacheItemList.Clear()             ' Will also remove Filtered caches
        '#################################################################################################

    End Sub

End Class
End Namespace
