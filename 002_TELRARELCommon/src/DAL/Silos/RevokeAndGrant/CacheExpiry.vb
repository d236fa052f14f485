Namespace DAL.Silos.RevokeAndGrant
''' <summary>
''' Called by API.Execute after every run; its body is empty, so nothing expires.
''' </summary>
Public Class CacheExpiry
    '-------------------------------------------------------------------------------------
    '   Expires on application of Revoke and Grant Proc
    '-------------------------------------------------------------------------------------
    Public Shared Sub ExpireProcessRelatedCache()


    End Sub

End Class
End Namespace
