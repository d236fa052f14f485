Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.DBUser_PasswordResetRequestAll
''' <summary>
''' Clears the cached lists that a change through DBUser_PasswordResetRequestAll makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Execute calls this from its Finally, so it runs after every call, failed ones included. Each
    ''' statement reaches its list through the shared RENNONOR.DataLayer object, so only the silo
    ''' instances held there are affected.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' The silo's own list comes first and is not repeated further down. BlockingCollection has
        ' no Clear member of its own, so this call resolves to an extension method from the
        ' imported helper namespaces.
        RENNONOR.DataLayer.DBUser_PasswordResetRequestAll.CacheItemList.Clear()
        ' From here come the lists of DBUser and the other DBUser_ silos. A user silo added to the
        ' data layer keeps its cached list through this change until a line is added for it here.
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_AdminPasswordResetRequest.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_BlockSQLAccess.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_ByUserName.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_CheckPassword.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_ClearPasswordReset.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_DeleteIsNotVerified.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_ForcedLogOut.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_ForcedLogOutDateTime.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_PasswordResetEmailSent.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_PasswordResetRequest.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SqlLoginAgentPassword.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_TeamMember.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_TeamMemberList.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_TeamRole.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_TwoFactorAccessCode.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_TwoFactorAccessCodeRequest.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_TwoFactorAuthenticatorEmailSent.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_TwoFactorAuthenticatorRequest.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_ValidateCode.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_Verified.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_VerifyEmailSent.CacheItemList.Clear()
        ' An exception from any Clear above skips every later line. Because this runs inside
        ' Execute's Finally, that exception would leave Execute in place of its ProcResult.
        RENNONOR.DataLayer.DBUser_VerifyRequest.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()
    End Sub
End Class
End Namespace
