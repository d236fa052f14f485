Imports TELRAREL.Common.DAL

Namespace DAL
    Partial Public Class AppDBService


        ''' <summary>
        ''' AppDBService keeps one lazily created API object per operation in instance fields, so
        ''' each AppDBService has its own set and two services never share one. Every accessor below
        ''' follows the same order: create while the field is Nothing, set the matching flag, then
        ''' return the field.
        ''' </summary>
        ' Private _dBUser_ClearPasswordReset As TELRAREL.Common.DAL.Silos.DBUser_ClearPasswordReset.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' The first read builds the API from DBConnection.AppDbCredentials. Later reads hand back
        ''' that same object.
        ''' </summary>
        Public ReadOnly Property DBUser_ClearPasswordReset() As TELRAREL.Common.DAL.Silos.DBUser_ClearPasswordReset.API
            Get
                ' Creation happens only while the field is Nothing, so
                ' DBConnection.AppDbCredentials is read once per accessor per service. A later
                ' change to it does not reach an API that has already been built.
                If _dBUser_ClearPasswordReset Is Nothing Then
                    ' If this constructor throws, the field stays Nothing and the flag line below
                    ' is skipped. The next read then tries to create the object again.
                    _dBUser_ClearPasswordReset = New TELRAREL.Common.DAL.Silos.DBUser_ClearPasswordReset.API(DBConnection.AppDbCredentials)
                End If
                ' The flag is set after the create step on every read, not only the first. True
                ' therefore means some caller has been handed the object, and nothing in this file
                ' sets it back to False.
                _dBUser_ClearPasswordReset_IsInstantiated = True
                ' Repeated reads return the same instance. For example, three reads build one API
                ' and leave the flag True from the first read on.
                Return _dBUser_ClearPasswordReset
            End Get
        End Property

        ''' <summary>
        ''' Holds the cached API for DBUser_DALSecurity. It is Nothing until the first read of that
        ''' property.
        ''' </summary>
        ' Private _dBUser_DALSecurity As TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' The API is created on first read and reused afterwards. Its flag turns True only once
        ''' construction has succeeded.
        ''' </summary>
        Public ReadOnly Property DBUser_DALSecurity() As TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.API
            Get
                ' Only the first successful read reaches the constructor. A read after a failed
                ' construction reaches it again.
                If _dBUser_DALSecurity Is Nothing Then
                    _dBUser_DALSecurity = New TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.API(DBConnection.AppDbCredentials)
                End If
                ' Placed after creation so a throwing constructor leaves
                ' DBUser_DALSecurity_IsInstantiated False.
                _dBUser_DALSecurity_IsInstantiated = True
                Return _dBUser_DALSecurity
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag never constructs the API, unlike DBUser_DALSecurity itself. It can be
        ''' checked to learn whether that object exists without creating one.
        ''' </summary>
        Public ReadOnly Property DBUser_DALSecurity_IsInstantiated() As Boolean
            Get
                Return _dBUser_DALSecurity_IsInstantiated
            End Get
        End Property

        ''' <summary>
        ''' Holds the cached API for DBUser_DeleteIsNotVerified, Nothing until first read.
        ''' </summary>
        ' Private _dBUser_DeleteIsNotVerified As TELRAREL.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Same lazy pattern: build with AppDbCredentials on first read, then reuse.
        ''' </summary>
        Public ReadOnly Property DBUser_DeleteIsNotVerified() As TELRAREL.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API
            Get
                If _dBUser_DeleteIsNotVerified Is Nothing Then
                    _dBUser_DeleteIsNotVerified = New TELRAREL.Common.DAL.Silos.DBUser_DeleteIsNotVerified.API(DBConnection.AppDbCredentials)
                End If
                ' Set on every read, after construction has succeeded.
                _dBUser_DeleteIsNotVerified_IsInstantiated = True
                Return _dBUser_DeleteIsNotVerified
            End Get
        End Property

        ''' <summary>
        ''' False until DBUser_DeleteIsNotVerified has been read and its constructor has returned.
        ''' Reading this flag creates nothing.
        ''' </summary>
        Public ReadOnly Property DBUser_DeleteIsNotVerified_IsInstantiated() As Boolean
            Get
                Return _dBUser_DeleteIsNotVerified_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_ForcedLogOut As TELRAREL.Common.DAL.Silos.DBUser_ForcedLogOut.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the same instance is returned for the life of this service.
        ''' </summary>
        Public ReadOnly Property DBUser_ForcedLogOut() As TELRAREL.Common.DAL.Silos.DBUser_ForcedLogOut.API
            Get
                If _dBUser_ForcedLogOut Is Nothing Then
                    _dBUser_ForcedLogOut = New TELRAREL.Common.DAL.Silos.DBUser_ForcedLogOut.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_ForcedLogOut_IsInstantiated = True
                Return _dBUser_ForcedLogOut
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUser_ForcedLogOut has been read successfully at least once. It does
        ''' not trigger creation.
        ''' </summary>
        Public ReadOnly Property DBUser_ForcedLogOut_IsInstantiated() As Boolean
            Get
                Return _dBUser_ForcedLogOut_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_ForcedLogOutDateTime As TELRAREL.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read from the credentials current at that moment, then reused.
        ''' </summary>
        Public ReadOnly Property DBUser_ForcedLogOutDateTime() As TELRAREL.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API
            Get
                If _dBUser_ForcedLogOutDateTime Is Nothing Then
                    _dBUser_ForcedLogOutDateTime = New TELRAREL.Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_ForcedLogOutDateTime_IsInstantiated = True
                Return _dBUser_ForcedLogOutDateTime
            End Get
        End Property

        ''' <summary>
        ''' False by default as a Boolean field. It turns True on the first successful read of
        ''' DBUser_ForcedLogOutDateTime.
        ''' </summary>
        Public ReadOnly Property DBUser_ForcedLogOutDateTime_IsInstantiated() As Boolean
            Get
                Return _dBUser_ForcedLogOutDateTime_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_Internal As TELRAREL.Common.DAL.Silos.DBUser_Internal.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then reused. Credentials are captured only at that first
        ''' construction.
        ''' </summary>
        Public ReadOnly Property DBUser_Internal() As TELRAREL.Common.DAL.Silos.DBUser_Internal.API
            Get
                If _dBUser_Internal Is Nothing Then
                    _dBUser_Internal = New TELRAREL.Common.DAL.Silos.DBUser_Internal.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_Internal_IsInstantiated = True
                Return _dBUser_Internal
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag leaves DBUser_Internal unbuilt if it has not been read yet.
        ''' </summary>
        Public ReadOnly Property DBUser_Internal_IsInstantiated() As Boolean
            Get
                Return _dBUser_Internal_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_IsAllPasswordResetEmailPending As TELRAREL.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached. A constructor failure leaves the field Nothing, so the next
        ''' read retries.
        ''' </summary>
        Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending() As TELRAREL.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API
            Get
                If _dBUser_IsAllPasswordResetEmailPending Is Nothing Then
                    _dBUser_IsAllPasswordResetEmailPending = New TELRAREL.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_IsAllPasswordResetEmailPending_IsInstantiated = True
                Return _dBUser_IsAllPasswordResetEmailPending
            End Get
        End Property

        ''' <summary>
        ''' True only after DBUser_IsAllPasswordResetEmailPending has returned an object once.
        ''' </summary>
        Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending_IsInstantiated() As Boolean
            Get
                Return _dBUser_IsAllPasswordResetEmailPending_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_IsTwoFactorAuthenticatorEmailPending As TELRAREL.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per AppDBService instance.
        ''' </summary>
        Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending() As TELRAREL.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API
            Get
                If _dBUser_IsTwoFactorAuthenticatorEmailPending Is Nothing Then
                    _dBUser_IsTwoFactorAuthenticatorEmailPending = New TELRAREL.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated = True
                Return _dBUser_IsTwoFactorAuthenticatorEmailPending
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUser_IsTwoFactorAuthenticatorEmailPending has been handed out. It does
        ''' not build it.
        ''' </summary>
        Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated() As Boolean
            Get
                Return _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_IsVerifyEmailPending As TELRAREL.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the cached instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUser_IsVerifyEmailPending() As TELRAREL.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API
            Get
                If _dBUser_IsVerifyEmailPending Is Nothing Then
                    _dBUser_IsVerifyEmailPending = New TELRAREL.Common.DAL.Silos.DBUser_IsVerifyEmailPending.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_IsVerifyEmailPending_IsInstantiated = True
                Return _dBUser_IsVerifyEmailPending
            End Get
        End Property

        ''' <summary>
        ''' False until the first successful read of DBUser_IsVerifyEmailPending.
        ''' </summary>
        Public ReadOnly Property DBUser_IsVerifyEmailPending_IsInstantiated() As Boolean
            Get
                Return _dBUser_IsVerifyEmailPending_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_List As TELRAREL.Common.DAL.Silos.DBUser_List.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then reused. Each AppDBService builds its own instance.
        ''' </summary>
        Public ReadOnly Property DBUser_List() As TELRAREL.Common.DAL.Silos.DBUser_List.API
            Get
                If _dBUser_List Is Nothing Then
                    _dBUser_List = New TELRAREL.Common.DAL.Silos.DBUser_List.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_List_IsInstantiated = True
                Return _dBUser_List
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag never constructs DBUser_List.
        ''' </summary>
        Public ReadOnly Property DBUser_List_IsInstantiated() As Boolean
            Get
                Return _dBUser_List_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_Options As TELRAREL.Common.DAL.Silos.DBUser_Options.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created from AppDbCredentials and kept for reuse.
        ''' </summary>
        Public ReadOnly Property DBUser_Options() As TELRAREL.Common.DAL.Silos.DBUser_Options.API
            Get
                If _dBUser_Options Is Nothing Then
                    _dBUser_Options = New TELRAREL.Common.DAL.Silos.DBUser_Options.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_Options_IsInstantiated = True
                Return _dBUser_Options
            End Get
        End Property

        ''' <summary>
        ''' True after DBUser_Options has been read once without its constructor throwing.
        ''' </summary>
        Public ReadOnly Property DBUser_Options_IsInstantiated() As Boolean
            Get
                Return _dBUser_Options_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_PasswordResetEmailSent As TELRAREL.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached. Later reads skip construction.
        ''' </summary>
        Public ReadOnly Property DBUser_PasswordResetEmailSent() As TELRAREL.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API
            Get
                If _dBUser_PasswordResetEmailSent Is Nothing Then
                    _dBUser_PasswordResetEmailSent = New TELRAREL.Common.DAL.Silos.DBUser_PasswordResetEmailSent.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_PasswordResetEmailSent_IsInstantiated = True
                Return _dBUser_PasswordResetEmailSent
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUser_PasswordResetEmailSent exists, without creating it.
        ''' </summary>
        Public ReadOnly Property DBUser_PasswordResetEmailSent_IsInstantiated() As Boolean
            Get
                Return _dBUser_PasswordResetEmailSent_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_PasswordResetRequest As TELRAREL.Common.DAL.Silos.DBUser_PasswordResetRequest.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the same instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUser_PasswordResetRequest() As TELRAREL.Common.DAL.Silos.DBUser_PasswordResetRequest.API
            Get
                If _dBUser_PasswordResetRequest Is Nothing Then
                    _dBUser_PasswordResetRequest = New TELRAREL.Common.DAL.Silos.DBUser_PasswordResetRequest.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_PasswordResetRequest_IsInstantiated = True
                Return _dBUser_PasswordResetRequest
            End Get
        End Property

        ''' <summary>
        ''' False until DBUser_PasswordResetRequest has been read successfully.
        ''' </summary>
        Public ReadOnly Property DBUser_PasswordResetRequest_IsInstantiated() As Boolean
            Get
                Return _dBUser_PasswordResetRequest_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_PasswordResetRequestAll As TELRAREL.Common.DAL.Silos.DBUser_PasswordResetRequestAll.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per service instance.
        ''' </summary>
        Public ReadOnly Property DBUser_PasswordResetRequestAll() As TELRAREL.Common.DAL.Silos.DBUser_PasswordResetRequestAll.API
            Get
                If _dBUser_PasswordResetRequestAll Is Nothing Then
                    _dBUser_PasswordResetRequestAll = New TELRAREL.Common.DAL.Silos.DBUser_PasswordResetRequestAll.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_PasswordResetRequestAll_IsInstantiated = True
                Return _dBUser_PasswordResetRequestAll
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag leaves DBUser_PasswordResetRequestAll untouched.
        ''' </summary>
        Public ReadOnly Property DBUser_PasswordResetRequestAll_IsInstantiated() As Boolean
            Get
                Return _dBUser_PasswordResetRequestAll_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_Search As TELRAREL.Common.DAL.Silos.DBUser_Search.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read with the credentials current then, and reused afterwards.
        ''' </summary>
        Public ReadOnly Property DBUser_Search() As TELRAREL.Common.DAL.Silos.DBUser_Search.API
            Get
                If _dBUser_Search Is Nothing Then
                    _dBUser_Search = New TELRAREL.Common.DAL.Silos.DBUser_Search.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_Search_IsInstantiated = True
                Return _dBUser_Search
            End Get
        End Property

        ''' <summary>
        ''' True once DBUser_Search has been handed to a caller.
        ''' </summary>
        Public ReadOnly Property DBUser_Search_IsInstantiated() As Boolean
            Get
                Return _dBUser_Search_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_SimpleList As TELRAREL.Common.DAL.Silos.DBUser_SimpleList.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property DBUser_SimpleList() As TELRAREL.Common.DAL.Silos.DBUser_SimpleList.API
            Get
                If _dBUser_SimpleList Is Nothing Then
                    _dBUser_SimpleList = New TELRAREL.Common.DAL.Silos.DBUser_SimpleList.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_SimpleList_IsInstantiated = True
                Return _dBUser_SimpleList
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUser_SimpleList has been created, without creating it.
        ''' </summary>
        Public ReadOnly Property DBUser_SimpleList_IsInstantiated() As Boolean
            Get
                Return _dBUser_SimpleList_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_SqlLoginAgentPassword As TELRAREL.Common.DAL.Silos.DBUser_SqlLoginAgentPassword.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then reused. Credentials read later do not replace the ones it was
        ''' built with.
        ''' </summary>
        Public ReadOnly Property DBUser_SqlLoginAgentPassword() As TELRAREL.Common.DAL.Silos.DBUser_SqlLoginAgentPassword.API
            Get
                If _dBUser_SqlLoginAgentPassword Is Nothing Then
                    _dBUser_SqlLoginAgentPassword = New TELRAREL.Common.DAL.Silos.DBUser_SqlLoginAgentPassword.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_SqlLoginAgentPassword_IsInstantiated = True
                Return _dBUser_SqlLoginAgentPassword
            End Get
        End Property

        ''' <summary>
        ''' False until the first successful read of DBUser_SqlLoginAgentPassword.
        ''' </summary>
        Public ReadOnly Property DBUser_SqlLoginAgentPassword_IsInstantiated() As Boolean
            Get
                Return _dBUser_SqlLoginAgentPassword_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_SQLServerList As TELRAREL.Common.DAL.Silos.DBUser_SQLServerList.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per AppDBService.
        ''' </summary>
        Public ReadOnly Property DBUser_SQLServerList() As TELRAREL.Common.DAL.Silos.DBUser_SQLServerList.API
            Get
                If _dBUser_SQLServerList Is Nothing Then
                    _dBUser_SQLServerList = New TELRAREL.Common.DAL.Silos.DBUser_SQLServerList.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_SQLServerList_IsInstantiated = True
                Return _dBUser_SQLServerList
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag never constructs DBUser_SQLServerList.
        ''' </summary>
        Public ReadOnly Property DBUser_SQLServerList_IsInstantiated() As Boolean
            Get
                Return _dBUser_SQLServerList_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_TeamMember As TELRAREL.Common.DAL.Silos.DBUser_TeamMember.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the same instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUser_TeamMember() As TELRAREL.Common.DAL.Silos.DBUser_TeamMember.API
            Get
                If _dBUser_TeamMember Is Nothing Then
                    _dBUser_TeamMember = New TELRAREL.Common.DAL.Silos.DBUser_TeamMember.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_TeamMember_IsInstantiated = True
                Return _dBUser_TeamMember
            End Get
        End Property

        ''' <summary>
        ''' True after DBUser_TeamMember has been read once without a constructor failure.
        ''' </summary>
        Public ReadOnly Property DBUser_TeamMember_IsInstantiated() As Boolean
            Get
                Return _dBUser_TeamMember_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_TeamMemberList As TELRAREL.Common.DAL.Silos.DBUser_TeamMemberList.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property DBUser_TeamMemberList() As TELRAREL.Common.DAL.Silos.DBUser_TeamMemberList.API
            Get
                If _dBUser_TeamMemberList Is Nothing Then
                    _dBUser_TeamMemberList = New TELRAREL.Common.DAL.Silos.DBUser_TeamMemberList.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_TeamMemberList_IsInstantiated = True
                Return _dBUser_TeamMemberList
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUser_TeamMemberList exists, without building it.
        ''' </summary>
        Public ReadOnly Property DBUser_TeamMemberList_IsInstantiated() As Boolean
            Get
                Return _dBUser_TeamMemberList_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_TeamRole As TELRAREL.Common.DAL.Silos.DBUser_TeamRole.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property DBUser_TeamRole() As TELRAREL.Common.DAL.Silos.DBUser_TeamRole.API
            Get
                If _dBUser_TeamRole Is Nothing Then
                    _dBUser_TeamRole = New TELRAREL.Common.DAL.Silos.DBUser_TeamRole.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_TeamRole_IsInstantiated = True
                Return _dBUser_TeamRole
            End Get
        End Property

        ''' <summary>
        ''' False until DBUser_TeamRole has been read successfully.
        ''' </summary>
        Public ReadOnly Property DBUser_TeamRole_IsInstantiated() As Boolean
            Get
                Return _dBUser_TeamRole_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_TwoFactorAccessCode As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAccessCode.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per service instance.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAccessCode() As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAccessCode.API
            Get
                If _dBUser_TwoFactorAccessCode Is Nothing Then
                    _dBUser_TwoFactorAccessCode = New TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAccessCode.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_TwoFactorAccessCode_IsInstantiated = True
                Return _dBUser_TwoFactorAccessCode
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag leaves DBUser_TwoFactorAccessCode unbuilt if it has not been read.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAccessCode_IsInstantiated() As Boolean
            Get
                Return _dBUser_TwoFactorAccessCode_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_TwoFactorAccessCodeRequest As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAccessCodeRequest.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the cached instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest() As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAccessCodeRequest.API
            Get
                If _dBUser_TwoFactorAccessCodeRequest Is Nothing Then
                    _dBUser_TwoFactorAccessCodeRequest = New TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAccessCodeRequest.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_TwoFactorAccessCodeRequest_IsInstantiated = True
                Return _dBUser_TwoFactorAccessCodeRequest
            End Get
        End Property

        ''' <summary>
        ''' True once DBUser_TwoFactorAccessCodeRequest has been handed out.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest_IsInstantiated() As Boolean
            Get
                Return _dBUser_TwoFactorAccessCodeRequest_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_TwoFactorAuthenticatorEmailSent As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAuthenticatorEmailSent.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent() As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAuthenticatorEmailSent.API
            Get
                If _dBUser_TwoFactorAuthenticatorEmailSent Is Nothing Then
                    _dBUser_TwoFactorAuthenticatorEmailSent = New TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAuthenticatorEmailSent.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated = True
                Return _dBUser_TwoFactorAuthenticatorEmailSent
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUser_TwoFactorAuthenticatorEmailSent has been created, without
        ''' creating it.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated() As Boolean
            Get
                Return _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_TwoFactorAuthenticatorRequest As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAuthenticatorRequest.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest() As TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAuthenticatorRequest.API
            Get
                If _dBUser_TwoFactorAuthenticatorRequest Is Nothing Then
                    _dBUser_TwoFactorAuthenticatorRequest = New TELRAREL.Common.DAL.Silos.DBUser_TwoFactorAuthenticatorRequest.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated = True
                Return _dBUser_TwoFactorAuthenticatorRequest
            End Get
        End Property

        ''' <summary>
        ''' False until the first successful read of DBUser_TwoFactorAuthenticatorRequest.
        ''' </summary>
        Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest_IsInstantiated() As Boolean
            Get
                Return _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_ValidateCode As TELRAREL.Common.DAL.Silos.DBUser_ValidateCode.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created from AppDbCredentials and cached.
        ''' </summary>
        Public ReadOnly Property DBUser_ValidateCode() As TELRAREL.Common.DAL.Silos.DBUser_ValidateCode.API
            Get
                If _dBUser_ValidateCode Is Nothing Then
                    _dBUser_ValidateCode = New TELRAREL.Common.DAL.Silos.DBUser_ValidateCode.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_ValidateCode_IsInstantiated = True
                Return _dBUser_ValidateCode
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag never constructs DBUser_ValidateCode.
        ''' </summary>
        Public ReadOnly Property DBUser_ValidateCode_IsInstantiated() As Boolean
            Get
                Return _dBUser_ValidateCode_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_Verified As TELRAREL.Common.DAL.Silos.DBUser_Verified.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the same instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUser_Verified() As TELRAREL.Common.DAL.Silos.DBUser_Verified.API
            Get
                If _dBUser_Verified Is Nothing Then
                    _dBUser_Verified = New TELRAREL.Common.DAL.Silos.DBUser_Verified.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_Verified_IsInstantiated = True
                Return _dBUser_Verified
            End Get
        End Property

        ''' <summary>
        ''' True after DBUser_Verified has been read once without its constructor throwing.
        ''' </summary>
        Public ReadOnly Property DBUser_Verified_IsInstantiated() As Boolean
            Get
                Return _dBUser_Verified_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_VerifyEmailSent As TELRAREL.Common.DAL.Silos.DBUser_VerifyEmailSent.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per AppDBService.
        ''' </summary>
        Public ReadOnly Property DBUser_VerifyEmailSent() As TELRAREL.Common.DAL.Silos.DBUser_VerifyEmailSent.API
            Get
                If _dBUser_VerifyEmailSent Is Nothing Then
                    _dBUser_VerifyEmailSent = New TELRAREL.Common.DAL.Silos.DBUser_VerifyEmailSent.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_VerifyEmailSent_IsInstantiated = True
                Return _dBUser_VerifyEmailSent
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUser_VerifyEmailSent exists, without building it.
        ''' </summary>
        Public ReadOnly Property DBUser_VerifyEmailSent_IsInstantiated() As Boolean
            Get
                Return _dBUser_VerifyEmailSent_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_VerifyRequest As TELRAREL.Common.DAL.Silos.DBUser_VerifyRequest.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property DBUser_VerifyRequest() As TELRAREL.Common.DAL.Silos.DBUser_VerifyRequest.API
            Get
                If _dBUser_VerifyRequest Is Nothing Then
                    _dBUser_VerifyRequest = New TELRAREL.Common.DAL.Silos.DBUser_VerifyRequest.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_VerifyRequest_IsInstantiated = True
                Return _dBUser_VerifyRequest
            End Get
        End Property

        ''' <summary>
        ''' False until DBUser_VerifyRequest has been read successfully.
        ''' </summary>
        Public ReadOnly Property DBUser_VerifyRequest_IsInstantiated() As Boolean
            Get
                Return _dBUser_VerifyRequest_IsInstantiated
            End Get
        End Property

        ' Private _dBUser_WebEmailVerify As TELRAREL.Common.DAL.Silos.DBUser_WebEmailVerify.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property DBUser_WebEmailVerify() As TELRAREL.Common.DAL.Silos.DBUser_WebEmailVerify.API
            Get
                If _dBUser_WebEmailVerify Is Nothing Then
                    _dBUser_WebEmailVerify = New TELRAREL.Common.DAL.Silos.DBUser_WebEmailVerify.API(DBConnection.AppDbCredentials)
                End If
                _dBUser_WebEmailVerify_IsInstantiated = True
                Return _dBUser_WebEmailVerify
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag leaves DBUser_WebEmailVerify untouched.
        ''' </summary>
        Public ReadOnly Property DBUser_WebEmailVerify_IsInstantiated() As Boolean
            Get
                Return _dBUser_WebEmailVerify_IsInstantiated
            End Get
        End Property

        ' Private _dBUserPassword As TELRAREL.Common.DAL.Silos.DBUserPassword.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the cached instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUserPassword() As TELRAREL.Common.DAL.Silos.DBUserPassword.API
            Get
                If _dBUserPassword Is Nothing Then
                    _dBUserPassword = New TELRAREL.Common.DAL.Silos.DBUserPassword.API(DBConnection.AppDbCredentials)
                End If
                _dBUserPassword_IsInstantiated = True
                Return _dBUserPassword
            End Get
        End Property

        ''' <summary>
        ''' True once DBUserPassword has been handed to a caller.
        ''' </summary>
        Public ReadOnly Property DBUserPassword_IsInstantiated() As Boolean
            Get
                Return _dBUserPassword_IsInstantiated
            End Get
        End Property

        ' Private _dBUserPassword_IsCurrent As TELRAREL.Common.DAL.Silos.DBUserPassword_IsCurrent.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per service instance.
        ''' </summary>
        Public ReadOnly Property DBUserPassword_IsCurrent() As TELRAREL.Common.DAL.Silos.DBUserPassword_IsCurrent.API
            Get
                If _dBUserPassword_IsCurrent Is Nothing Then
                    _dBUserPassword_IsCurrent = New TELRAREL.Common.DAL.Silos.DBUserPassword_IsCurrent.API(DBConnection.AppDbCredentials)
                End If
                _dBUserPassword_IsCurrent_IsInstantiated = True
                Return _dBUserPassword_IsCurrent
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUserPassword_IsCurrent has been created, without creating it.
        ''' </summary>
        Public ReadOnly Property DBUserPassword_IsCurrent_IsInstantiated() As Boolean
            Get
                Return _dBUserPassword_IsCurrent_IsInstantiated
            End Get
        End Property

        ' Private _dBUserPermission As TELRAREL.Common.DAL.Silos.DBUserPermission.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property DBUserPermission() As TELRAREL.Common.DAL.Silos.DBUserPermission.API
            Get
                If _dBUserPermission Is Nothing Then
                    _dBUserPermission = New TELRAREL.Common.DAL.Silos.DBUserPermission.API(DBConnection.AppDbCredentials)
                End If
                _dBUserPermission_IsInstantiated = True
                Return _dBUserPermission
            End Get
        End Property

        ''' <summary>
        ''' False until the first successful read of DBUserPermission.
        ''' </summary>
        Public ReadOnly Property DBUserPermission_IsInstantiated() As Boolean
            Get
                Return _dBUserPermission_IsInstantiated
            End Get
        End Property

        ' Private _dBUserRole As TELRAREL.Common.DAL.Silos.DBUserRole.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property DBUserRole() As TELRAREL.Common.DAL.Silos.DBUserRole.API
            Get
                If _dBUserRole Is Nothing Then
                    _dBUserRole = New TELRAREL.Common.DAL.Silos.DBUserRole.API(DBConnection.AppDbCredentials)
                End If
                _dBUserRole_IsInstantiated = True
                Return _dBUserRole
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag never constructs DBUserRole.
        ''' </summary>
        Public ReadOnly Property DBUserRole_IsInstantiated() As Boolean
            Get
                Return _dBUserRole_IsInstantiated
            End Get
        End Property

        ' Private _dBUserRole_InvalidSQLRole As TELRAREL.Common.DAL.Silos.DBUserRole_InvalidSQLRole.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the same instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUserRole_InvalidSQLRole() As TELRAREL.Common.DAL.Silos.DBUserRole_InvalidSQLRole.API
            Get
                If _dBUserRole_InvalidSQLRole Is Nothing Then
                    _dBUserRole_InvalidSQLRole = New TELRAREL.Common.DAL.Silos.DBUserRole_InvalidSQLRole.API(DBConnection.AppDbCredentials)
                End If
                _dBUserRole_InvalidSQLRole_IsInstantiated = True
                Return _dBUserRole_InvalidSQLRole
            End Get
        End Property

        ''' <summary>
        ''' True after DBUserRole_InvalidSQLRole has been read once without a constructor failure.
        ''' </summary>
        Public ReadOnly Property DBUserRole_InvalidSQLRole_IsInstantiated() As Boolean
            Get
                Return _dBUserRole_InvalidSQLRole_IsInstantiated
            End Get
        End Property

        ' Private _dBUserRole_MissingSQLRole As TELRAREL.Common.DAL.Silos.DBUserRole_MissingSQLRole.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per AppDBService.
        ''' </summary>
        Public ReadOnly Property DBUserRole_MissingSQLRole() As TELRAREL.Common.DAL.Silos.DBUserRole_MissingSQLRole.API
            Get
                If _dBUserRole_MissingSQLRole Is Nothing Then
                    _dBUserRole_MissingSQLRole = New TELRAREL.Common.DAL.Silos.DBUserRole_MissingSQLRole.API(DBConnection.AppDbCredentials)
                End If
                _dBUserRole_MissingSQLRole_IsInstantiated = True
                Return _dBUserRole_MissingSQLRole
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUserRole_MissingSQLRole exists, without building it.
        ''' </summary>
        Public ReadOnly Property DBUserRole_MissingSQLRole_IsInstantiated() As Boolean
            Get
                Return _dBUserRole_MissingSQLRole_IsInstantiated
            End Get
        End Property

        ' Private _dBUserRoleSecurity As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity() As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity.API
            Get
                If _dBUserRoleSecurity Is Nothing Then
                    _dBUserRoleSecurity = New TELRAREL.Common.DAL.Silos.DBUserRoleSecurity.API(DBConnection.AppDbCredentials)
                End If
                _dBUserRoleSecurity_IsInstantiated = True
                Return _dBUserRoleSecurity
            End Get
        End Property

        ''' <summary>
        ''' False until DBUserRoleSecurity has been read successfully.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity_IsInstantiated() As Boolean
            Get
                Return _dBUserRoleSecurity_IsInstantiated
            End Get
        End Property

        ' Private _dBUserRoleSecurity_IsFullAccess As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity_IsFullAccess() As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess.API
            Get
                If _dBUserRoleSecurity_IsFullAccess Is Nothing Then
                    _dBUserRoleSecurity_IsFullAccess = New TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess.API(DBConnection.AppDbCredentials)
                End If
                _dBUserRoleSecurity_IsFullAccess_IsInstantiated = True
                Return _dBUserRoleSecurity_IsFullAccess
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag leaves DBUserRoleSecurity_IsFullAccess unbuilt if it has not been
        ''' read.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity_IsFullAccess_IsInstantiated() As Boolean
            Get
                Return _dBUserRoleSecurity_IsFullAccess_IsInstantiated
            End Get
        End Property

        ' Private _dBUserRoleSecurity_List As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_List.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the cached instance is returned.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity_List() As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_List.API
            Get
                If _dBUserRoleSecurity_List Is Nothing Then
                    _dBUserRoleSecurity_List = New TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_List.API(DBConnection.AppDbCredentials)
                End If
                _dBUserRoleSecurity_List_IsInstantiated = True
                Return _dBUserRoleSecurity_List
            End Get
        End Property

        ''' <summary>
        ''' True once DBUserRoleSecurity_List has been handed out.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity_List_IsInstantiated() As Boolean
            Get
                Return _dBUserRoleSecurity_List_IsInstantiated
            End Get
        End Property

        ' Private _dBUserRoleSecurity_Refresh As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_Refresh.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per service instance.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity_Refresh() As TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_Refresh.API
            Get
                If _dBUserRoleSecurity_Refresh Is Nothing Then
                    _dBUserRoleSecurity_Refresh = New TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_Refresh.API(DBConnection.AppDbCredentials)
                End If
                _dBUserRoleSecurity_Refresh_IsInstantiated = True
                Return _dBUserRoleSecurity_Refresh
            End Get
        End Property

        ''' <summary>
        ''' Reports whether DBUserRoleSecurity_Refresh has been created, without creating it.
        ''' </summary>
        Public ReadOnly Property DBUserRoleSecurity_Refresh_IsInstantiated() As Boolean
            Get
                Return _dBUserRoleSecurity_Refresh_IsInstantiated
            End Get
        End Property

        ' Private _dBUserTeamRole As TELRAREL.Common.DAL.Silos.DBUserTeamRole.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property DBUserTeamRole() As TELRAREL.Common.DAL.Silos.DBUserTeamRole.API
            Get
                If _dBUserTeamRole Is Nothing Then
                    _dBUserTeamRole = New TELRAREL.Common.DAL.Silos.DBUserTeamRole.API(DBConnection.AppDbCredentials)
                End If
                _dBUserTeamRole_IsInstantiated = True
                Return _dBUserTeamRole
            End Get
        End Property

        ''' <summary>
        ''' False until the first successful read of DBUserTeamRole.
        ''' </summary>
        Public ReadOnly Property DBUserTeamRole_IsInstantiated() As Boolean
            Get
                Return _dBUserTeamRole_IsInstantiated
            End Get
        End Property

        ' Private _dBWebCacheExpiry As TELRAREL.Common.DAL.Silos.DBWebCacheExpiry.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property DBWebCacheExpiry() As TELRAREL.Common.DAL.Silos.DBWebCacheExpiry.API
            Get
                If _dBWebCacheExpiry Is Nothing Then
                    _dBWebCacheExpiry = New TELRAREL.Common.DAL.Silos.DBWebCacheExpiry.API(DBConnection.AppDbCredentials)
                End If
                _dBWebCacheExpiry_IsInstantiated = True
                Return _dBWebCacheExpiry
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag never constructs DBWebCacheExpiry.
        ''' </summary>
        Public ReadOnly Property DBWebCacheExpiry_IsInstantiated() As Boolean
            Get
                Return _dBWebCacheExpiry_IsInstantiated
            End Get
        End Property

        ' Private _dropAllFunctions As TELRAREL.Common.DAL.Silos.DropAllFunctions.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the same instance is returned. Reading the property is enough
        ''' to construct it.
        ''' </summary>
        Public ReadOnly Property DropAllFunctions() As TELRAREL.Common.DAL.Silos.DropAllFunctions.API
            Get
                If _dropAllFunctions Is Nothing Then
                    _dropAllFunctions = New TELRAREL.Common.DAL.Silos.DropAllFunctions.API(DBConnection.AppDbCredentials)
                End If
                _dropAllFunctions_IsInstantiated = True
                Return _dropAllFunctions
            End Get
        End Property

        ''' <summary>
        ''' True after DropAllFunctions has been read once without its constructor throwing.
        ''' </summary>
        Public ReadOnly Property DropAllFunctions_IsInstantiated() As Boolean
            Get
                Return _dropAllFunctions_IsInstantiated
            End Get
        End Property

        ' Private _employerType As TELRAREL.Common.DAL.Silos.EmployerType.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per AppDBService.
        ''' </summary>
        Public ReadOnly Property EmployerType() As TELRAREL.Common.DAL.Silos.EmployerType.API
            Get
                If _employerType Is Nothing Then
                    _employerType = New TELRAREL.Common.DAL.Silos.EmployerType.API(DBConnection.AppDbCredentials)
                End If
                _employerType_IsInstantiated = True
                Return _employerType
            End Get
        End Property

        ''' <summary>
        ''' Reports whether EmployerType exists, without building it.
        ''' </summary>
        Public ReadOnly Property EmployerType_IsInstantiated() As Boolean
            Get
                Return _employerType_IsInstantiated
            End Get
        End Property

        ' Private _engagementLetter As TELRAREL.Common.DAL.Silos.EngagementLetter.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property EngagementLetter() As TELRAREL.Common.DAL.Silos.EngagementLetter.API
            Get
                If _engagementLetter Is Nothing Then
                    _engagementLetter = New TELRAREL.Common.DAL.Silos.EngagementLetter.API(DBConnection.AppDbCredentials)
                End If
                _engagementLetter_IsInstantiated = True
                Return _engagementLetter
            End Get
        End Property

        ''' <summary>
        ''' False until EngagementLetter has been read successfully.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_IsInstantiated
            End Get
        End Property

        ' Private _engagementLetter_Accepted As TELRAREL.Common.DAL.Silos.EngagementLetter_Accepted.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_Accepted() As TELRAREL.Common.DAL.Silos.EngagementLetter_Accepted.API
            Get
                If _engagementLetter_Accepted Is Nothing Then
                    _engagementLetter_Accepted = New TELRAREL.Common.DAL.Silos.EngagementLetter_Accepted.API(DBConnection.AppDbCredentials)
                End If
                _engagementLetter_Accepted_IsInstantiated = True
                Return _engagementLetter_Accepted
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag leaves EngagementLetter_Accepted untouched.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_Accepted_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_Accepted_IsInstantiated
            End Get
        End Property

        ' Private _engagementLetter_Declined As TELRAREL.Common.DAL.Silos.EngagementLetter_Declined.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the cached instance is returned.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_Declined() As TELRAREL.Common.DAL.Silos.EngagementLetter_Declined.API
            Get
                If _engagementLetter_Declined Is Nothing Then
                    _engagementLetter_Declined = New TELRAREL.Common.DAL.Silos.EngagementLetter_Declined.API(DBConnection.AppDbCredentials)
                End If
                _engagementLetter_Declined_IsInstantiated = True
                Return _engagementLetter_Declined
            End Get
        End Property

        ''' <summary>
        ''' True once EngagementLetter_Declined has been handed to a caller.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_Declined_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_Declined_IsInstantiated
            End Get
        End Property

        ' Private _engagementLetter_IsTermsEmailRequired As TELRAREL.Common.DAL.Silos.EngagementLetter_IsTermsEmailRequired.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached per service instance.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_IsTermsEmailRequired() As TELRAREL.Common.DAL.Silos.EngagementLetter_IsTermsEmailRequired.API
            Get
                If _engagementLetter_IsTermsEmailRequired Is Nothing Then
                    _engagementLetter_IsTermsEmailRequired = New TELRAREL.Common.DAL.Silos.EngagementLetter_IsTermsEmailRequired.API(DBConnection.AppDbCredentials)
                End If
                _engagementLetter_IsTermsEmailRequired_IsInstantiated = True
                Return _engagementLetter_IsTermsEmailRequired
            End Get
        End Property

        ''' <summary>
        ''' Reports whether EngagementLetter_IsTermsEmailRequired has been created, without creating
        ''' it.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_IsTermsEmailRequired_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_IsTermsEmailRequired_IsInstantiated
            End Get
        End Property

        ' Private _engagementLetter_List As TELRAREL.Common.DAL.Silos.EngagementLetter_List.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read and reused afterwards.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_List() As TELRAREL.Common.DAL.Silos.EngagementLetter_List.API
            Get
                If _engagementLetter_List Is Nothing Then
                    _engagementLetter_List = New TELRAREL.Common.DAL.Silos.EngagementLetter_List.API(DBConnection.AppDbCredentials)
                End If
                _engagementLetter_List_IsInstantiated = True
                Return _engagementLetter_List
            End Get
        End Property

        ''' <summary>
        ''' False until the first successful read of EngagementLetter_List.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_List_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_List_IsInstantiated
            End Get
        End Property

        ' Private _engagementLetter_NotRequired As TELRAREL.Common.DAL.Silos.EngagementLetter_NotRequired.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Lazily created and cached.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_NotRequired() As TELRAREL.Common.DAL.Silos.EngagementLetter_NotRequired.API
            Get
                If _engagementLetter_NotRequired Is Nothing Then
                    _engagementLetter_NotRequired = New TELRAREL.Common.DAL.Silos.EngagementLetter_NotRequired.API(DBConnection.AppDbCredentials)
                End If
                _engagementLetter_NotRequired_IsInstantiated = True
                Return _engagementLetter_NotRequired
            End Get
        End Property

        ''' <summary>
        ''' Reading this flag never constructs EngagementLetter_NotRequired.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_NotRequired_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_NotRequired_IsInstantiated
            End Get
        End Property

        ' Private _engagementLetter_ReadyToSend As TELRAREL.Common.DAL.Silos.EngagementLetter_ReadyToSend.API ' repeat: declared in AppDBService.vb
        ''' <summary>
        ''' Built on first read, then the same instance is returned.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_ReadyToSend() As TELRAREL.Common.DAL.Silos.EngagementLetter_ReadyToSend.API
            Get
                If _engagementLetter_ReadyToSend Is Nothing Then
                    _engagementLetter_ReadyToSend = New TELRAREL.Common.DAL.Silos.EngagementLetter_ReadyToSend.API(DBConnection.AppDbCredentials)
                End If
                _engagementLetter_ReadyToSend_IsInstantiated = True
                Return _engagementLetter_ReadyToSend
            End Get
        End Property

        ''' <summary>
        ''' True after EngagementLetter_ReadyToSend has been read once without a constructor
        ''' failure.
        ''' </summary>
        Public ReadOnly Property EngagementLetter_ReadyToSend_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_ReadyToSend_IsInstantiated
            End Get
        End Property

        Public ReadOnly Property EngagementLetter_Sent_IsInstantiated() As Boolean
            Get
                Return _engagementLetter_Sent_IsInstantiated
            End Get
        End Property

    End Class
End Namespace
