' Keeps the cached data for the project type efficiency grid and its two lookup columns, and
' IsValid says whether that cache can still be reused. The properties sit in a Module, so every
' caller in the assembly shares them, and IsValid clears the same shared state it checks.
Namespace ProjectType.Details

Friend Module ProjectTypeEfficiencyGrid_DATA

#Region "Properties"

  Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

  Public Property ProjectComplexityID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

  Public Property TeamRoleID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

#End Region ' Properties

#Region "Methods"

  Public Function IsValid() As Boolean

    Dim OK As Boolean

    If (CacheItem Is Nothing) Then
      OK = False
    ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectTypeEfficiency.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
      CacheItem = Nothing
      OK = False
    ElseIf (Not ProjectComplexityID_CACHEITEM Is Nothing) _
        AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectComplexity.CacheExists(ProjectComplexityID_CACHEITEM.CacheItemID) _
        Or Date.Compare(ProjectComplexityID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
      ' The brackets keep the AndAlso null guard over both checks, so a Nothing lookup entry
      ' passes, and because ElseIf stops at the first failure, one call clears at most one entry.
      ProjectComplexityID_CACHEITEM = Nothing
      OK = False
    ElseIf (Not TeamRoleID_CACHEITEM Is Nothing) _
        AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) _
        Or Date.Compare(TeamRoleID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
      TeamRoleID_CACHEITEM = Nothing
      OK = False
    Else
      OK = True
    End If

    Return OK

  End Function

#End Region ' Methods


End Module

End Namespace
