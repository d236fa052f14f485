Namespace DAL.Silos.WinScreen
''' <summary>
''' The IDs this silo names MessageQueues: DBProcData IDs of its procedures (usp_DeleteWinScreen, usp_GetWinScreen, usp_SaveWinScreen) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Class MessageQueues
    Friend Class WinScreen
        Friend Enum DBQueueID
            usp_GetWinScreen = 18870
            usp_SaveWinScreen = 18873
            usp_DeleteWinScreen = 18868
        End Enum
    End Class
End Class
End Namespace
