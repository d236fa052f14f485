' Works like the main grid's check but against the summary list: IsValid returns False and clears
' CacheItem when it is unset, gone from the data layer's cache, or expired at or before now.
Namespace TimesheetKPI.Details
    Module TimesheetKPI_SummaryGrid_DATA
#Region " Properties "

        Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

#End Region

#Region " Methods "

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then

                CacheItem = Nothing

                Return False

            End If

            Return True
        End Function

#End Region

    End Module
End Namespace
