' Tracks the grid's cached service line role data and reports whether it can still be used,
' clearing it once it is gone from the data layer or has expired.
Imports TELRAREL.Main.Screens.ServiceLineRole.List
Imports TELRAREL.Main.Core

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Core
Imports TELRAREL.Common.DAL.Definitions


Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace ServiceLineRole.List


    Friend Module Grid_DATA


        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not DataLayer.ServiceLineRole.CacheExists(CacheItem.CacheItemID) _
                   Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then

                ' Clearing here makes later calls return False at the Nothing test, without asking
                ' the data layer, until a new entry is assigned.
                CacheItem = Nothing
                Return False

            Else
                Return True
            End If

        End Function




    End Module


End Namespace
