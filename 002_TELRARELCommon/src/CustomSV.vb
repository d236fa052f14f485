' Sets the shared application settings and builds the account-verification email sent to web
' users. InitialiseRENNONOR writes fixed values onto Helpers.RENNONOR. WebAppDisplayName looks up
' a company name to show as the application's name, taken either from a workflow type row or from
' the user's own row. SendEmail_WebEmailVerify loads one user's verification data and picks the
' wording for the sign-up case. It then assembles an HTML body with a link carrying the username,
' validation code and workflow type, and sends it through the client's configured remote email
' server.
Imports System.Text

Public Module CustomSV

    ''' <summary>
    ''' Writes fixed values onto the shared Helpers.RENNONOR settings. fromWeb is the only input, so
    ''' every other setting is the same for desktop and web callers.
    ''' </summary>
    Public Sub InitialiseRENNONOR(Optional fromWeb As Boolean = False)
        Helpers.RENNONOR.IsWeb = fromWeb
        Helpers.RENNONOR.IsLiveBuild = True
        Helpers.RENNONOR.MainToolStripStatusSuffix = "UTC"
        Helpers.RENNONOR.AuthenticatorAppName = "Authy Authenticator"
    End Sub

    ''' <summary>
    ''' Returns a company name used as the application's display name. Without a user ID it reads
    ''' the first row of workflow type 3; with one it reads that user's row. When the lookup yields
    ''' no row, the null-conditional access returns Nothing instead of throwing.
    ''' </summary>
    Public Function WebAppDisplayName(dbUserID As Integer?) As String
        If Not dbUserID.HasValue Then
            Return Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.WorkflowType.Get(3, Nothing).Data, 0)?.Field(Of String)(DAL.Silos.WorkflowType.Fields.COMPANYNAME)
        Else
            Return Helpers.GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.DBUser.Get(dbUserID).Data, 0)?.Field(Of String)(DAL.Silos.DBUser.Fields.COMPANYNAME)
        End If
    End Function

    ''' <summary>
    ''' Sends the verify-your-account email for one user and returns the send result. It returns a
    ''' failed JobHelperResult carrying the error text instead when the data load fails or no email
    ''' server is set. Every value below is read from the first row of the user's verification data.
    ''' </summary>
    Public Function SendEmail_WebEmailVerify(dbUserID As Integer?) As Structures.JobHelperResult
        Dim workingData As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.Get(dbUserID),
            emailRemoteServerID As Integer?,
            displayName As String,
            compositeUsername As String,
            emailAddress As String,
            validationCode As String,
            isAdminSignup As Boolean,
            isEmailAddressChanged As Boolean,
            companyName As String,
            officePhoneNo As String,
            replyToDisplayName As String,
            replyToEmailAddress As String,
            isWELMEVELServiceLine As Boolean,
            workflowTypeName As String
        ' A failed load stops here with the data layer's extended message and a False success
        ' flag, before any row is read.
        If Not workingData.Success Then Return New Structures.JobHelperResult(workingData.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
        emailRemoteServerID = workingData.Data.Rows(0).Field(Of Integer?)(DAL.Silos.DBUser_WebEmailVerify.Fields.EMAILREMOTESERVERID)
        displayName = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.DISPLAYNAME)
        compositeUsername = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.COMPOSITEUSERNAME)
        emailAddress = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.EMAILADDRESS)
        validationCode = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.VALIDATIONCODE)
        isAdminSignup = workingData.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_WebEmailVerify.Fields.ISADMINSIGNUP)
        isEmailAddressChanged = workingData.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_WebEmailVerify.Fields.ISEMAILADDRESSCHANGED)
        companyName = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.COMPANYNAME)
        officePhoneNo = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.OFFICEPHONENO)
        replyToDisplayName = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.REPLYTODISPLAYNAME)
        replyToEmailAddress = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.REPLYTOEMAILADDRESS)
        isWELMEVELServiceLine = workingData.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_WebEmailVerify.Fields.ISEUSTSERVICELINE)
        workflowTypeName = workingData.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_WebEmailVerify.Fields.WORKFLOWTYPENAME)
        ' The EmailHelper below is built from this server ID, so a missing one ends the job with
        ' an error whose text names the user by display name.
        If Not emailRemoteServerID.HasValue Then Return New Structures.JobHelperResult(String.Format("An error occurred while emailing '{0}': The Email Remote Server for this Client has not been defined", displayName), Nothing, False, Nothing, Nothing)
        Dim appName As String = Helpers.RENNONOR.WebAppDisplayName(dbUserID)
        ' The username and workflow type name are URL-encoded. The validation code goes into
        ' the link as stored.
        Dim url As String = String.Format("{0}/base/VerifyEmail?u={1}&v={2}&WT={3}", Helpers.WebHelper.BaseAddress, System.Web.HttpUtility.UrlEncode(compositeUsername), validationCode, System.Web.HttpUtility.UrlEncode(workflowTypeName))
        Dim notation As String
        ' Admin sign-up takes priority over a changed address. An admin-created user is welcomed
        ' with their username and told the link sets their password. A changed address asks for
        ' re-verification, and any other case reads as a fresh sign-up.
        If isAdminSignup Then
            notation = String.Format("<p>Welcome to {0}.</p>", appName)
            notation += String.Format("<p>Your username is {0}.</p>", System.Web.HttpUtility.HtmlEncode(compositeUsername))
            notation += "<p>You can set your password by clicking the link below:</p>"
        ElseIf isEmailAddressChanged Then
            notation = String.Format("<p>Your {0} email address has been updated. Click this link to verify your account:</p>", appName)
        Else
            notation = String.Format("<p>Thanks for signing up to {0}. Click this link to verify your account:</p>", appName)
        End If
        Dim body As New StringBuilder
        body.Append("<p><font face='Arial' size='2'>")
        ' The display name is HTML-encoded before it goes into the greeting line.
        body.Append(String.Format("<p>{0},</p>", System.Web.HttpUtility.HtmlEncode(displayName)))
        body.Append(String.Format("{0}", notation))
        ' The verification link is written both as the href and as the visible text, so a reader
        ' can copy it when clicking fails.
        body.Append(String.Format("<p><a href=""{0}"">{1}</a></p>", url, url))
        body.Append("<p>(If you cannot click this link, please copy and paste it into your browser's address bar.)</p>")
        ' The login link reuses the base address and adds the URL-encoded workflow type under WT,
        ' the same parameter name the verification link uses.
        body.Append(String.Format("<p>If you have already verified your account, please log in at <a href=""{0}/?WT={1}"">{2}</a></p>", Helpers.WebHelper.BaseAddress, System.Web.HttpUtility.UrlEncode(workflowTypeName), Helpers.WebHelper.BaseAddress))
        ' Only non-admin sign-ups get the ignore-this-message line; for admin sign-ups an empty
        ' string is appended.
        body.Append(String.Format("{0}", If(isAdminSignup, "", String.Format("<p>If you haven't signed up to {0}, please ignore this message.</p>", appName))))
        body.Append("<p>Thanks,</p>")
        ' The signature reads "name | company" when a reply-to name exists, otherwise just the
        ' company name.
        If replyToDisplayName IsNot Nothing Then
            body.Append(String.Format("<p>{0} | {1}</p>", replyToDisplayName, companyName))
        Else
            body.Append(String.Format("<p>{0}</p>", companyName))
        End If
        body.Append("<p>")
        If companyName IsNot Nothing Then
            body.Append(String.Format("<div>Web >> <a>https://www.{0}.com</a></div>", companyName.ToLower.Replace(" ", "")))
        End If
        If replyToEmailAddress IsNot Nothing Then
            body.Append(String.Format("<div>Email >> {0}</div>", replyToEmailAddress))
        End If
        ' The service-line flag chooses between showing the office phone number and showing two
        ' fixed contact and review addresses.
        If isWELMEVELServiceLine Then
            body.Append(String.Format("<div>Phone >> Tel: {0}</div>", officePhoneNo))
        Else
            body.Append("<div>Contact >> <a>https://www.harborline-returns.example/contact</a></div>")
            body.Append("<div>Reviews >> <a>https://www.harborline-returns.example/customer-reviews/</a></div>")
        End If
        body.Append("<p>")
        body.Append("</font>")
        ' Subject and body are set at construction. The reply-to recipient is added before the
        ' addressee, and the send result is returned unchanged as this job's result.
        Dim email As New Helpers.EmailHelper(emailRemoteServerID, Nothing) With {.Subject = String.Format("Verify your {0} account", appName), .Body = body.ToString}
        email.AddReplyToRecipient(replyToEmailAddress, replyToDisplayName)
        email.AddRecipient(emailAddress, displayName)
        Return email.Send(True, Nothing, 2)
    End Function

End Module
