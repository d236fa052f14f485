' Tracks the single cache entry behind the team leave allowance grid. IsValid fails when the entry
' is unset, gone from the TeamLeaveAllowance cache, or at or past its expiry time; in the last two
' cases it is also cleared.
Imports TELRAREL.Common.BER.Screens.DBUser.Details
Imports TELRAREL.Common.BO
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DBUser.Details
    Friend Module TeamLeaveAllowanceGrid_DATA

        Public Property CacheItem As CacheItem

#Region " ISVALID "

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If (Not DataLayer.TeamLeaveAllowance.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

#End Region

    End Module
End Namespace
