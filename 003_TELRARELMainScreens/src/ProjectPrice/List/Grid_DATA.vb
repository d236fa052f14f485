' Keeps cache handles for the price grid's own rows and for the four lookup lists it uses, and
' reports whether all of them are still usable. The row handle is mandatory, so IsValid fails when
' it is missing, when the ProjectPrice cache no longer holds it, or when it has expired. Unlike
' the filter panel's visibility-based rule, the lookup handles are optional here and each one is
' checked only when it is set. Any stale handle is cleared to Nothing before False is returned.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL.Framework

Namespace ProjectPrice.List
    Module Grid_DATA
        Public Property CacheItem() As CacheItem
        Public Property CalendarYear_CACHEITEM() As CacheItem
        Public Property ProjectTypeID_CACHEITEM() As CacheItem
        Public Property ProjectComplexityID_CACHEITEM() As CacheItem
        Public Property CurrencyID_CACHEITEM() As CacheItem

        Public Function IsValid() As Boolean
            ' A missing row handle fails without clearing anything, since there is nothing to
            ' clear.
            If CacheItem Is Nothing Then Return False
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectPrice.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' A lookup handle left at Nothing passes, so a grid built without that lookup still
            ' counts as valid.
            If CalendarYear_CACHEITEM IsNot Nothing Then
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(CalendarYear_CACHEITEM.CacheItemID) _
                Or CalendarYear_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CalendarYear_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProjectTypeID_CACHEITEM IsNot Nothing Then
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeID_CACHEITEM.CacheItemID) _
                Or ProjectTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProjectTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ProjectComplexityID_CACHEITEM IsNot Nothing Then
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectComplexity.CacheExists(ProjectComplexityID_CACHEITEM.CacheItemID) _
                Or ProjectComplexityID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProjectComplexityID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CurrencyID_CACHEITEM IsNot Nothing Then
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) _
                Or CurrencyID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CurrencyID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every handle that is present is still current.
            Return True
        End Function
    End Module
End Namespace
