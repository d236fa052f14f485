' Keeps the cached data for the project type extension type grid and its lookup column in
' Module-level properties shared across the assembly. IsValid checks and prunes those entries.
Namespace ProjectType.Details

Friend Module ProjectTypeExtensionTypeGrid_DATA

#Region "Properties"

  Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

  Public Property ExtensionTypeID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

#End Region ' Properties

#Region "Methods"

  Public Function IsValid() As Boolean

    Dim OK As Boolean

    If (CacheItem Is Nothing) Then
      OK = False
    ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectTypeExtensionType.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
      CacheItem = Nothing
      OK = False
    ElseIf (Not ExtensionTypeID_CACHEITEM Is Nothing) _
        AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExtensionType.CacheExists(ExtensionTypeID_CACHEITEM.CacheItemID) _
        Or Date.Compare(ExtensionTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
      ' Only an entry that is present and then gone or expired is dropped here; once cleared, it
      ' passes on the next call.
      ExtensionTypeID_CACHEITEM = Nothing
      OK = False
    Else
      OK = True
    End If

    Return OK

  End Function

#End Region ' Methods


End Module

End Namespace
