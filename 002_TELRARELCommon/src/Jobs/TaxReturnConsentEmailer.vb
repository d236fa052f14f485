' Emails a consent confirmation, with the return's PDF report attached, for each tax return listed
' by RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired. Execute reads each row's values, passes
' them to SendEmail and calls TaxReturn_ConsentEmailSentDateTime.Save for each return whose email
' went out. A send error is logged and the loop moves on, while a failed read or save ends the
' job. Config_IsTaxReturnConsentEmailRequired is executed with False only when HasErrors is false
' after the loop.
Imports System.Text

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Reports

Namespace Jobs
Public Class TaxReturnConsentEmailer
    Inherits BaseJob

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.Get()

        ' If the list of returns cannot be read, the job fails before any email is attempted.
        If Not cacheItem.Success Then Return Me.Fail(cacheItem, False, False, Nothing)

        For Each dr As DataRow In cacheItem.Data.Rows

            Dim taxReturnID As Integer = dr.Field(Of Integer)(TaxReturn_IsConsentEmailRequired.Fields.TAXRETURNID)
            Dim consentsEmailRemoteServerID As Integer? = dr.Field(Of Integer?)(TaxReturn_IsConsentEmailRequired.Fields.EMAILREMOTESERVERID)
            Dim taxYear As Integer = dr.Field(Of Integer)(TaxReturn_IsConsentEmailRequired.Fields.TAXYEAR)

            Dim firstName As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.FIRSTNAME)
            Dim emailAddress As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.EMAILADDRESS)
            Dim clientName As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.CLIENTNAME)
            Dim workflowTypeName As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.WORKFLOWTYPENAME)
            Dim companyName As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.COMPANYNAME)
            Dim officePhoneNo As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.OFFICEPHONENO)
            Dim replyTodisplayName As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.REPLYTODISPLAYNAME)
            Dim replyToemailAddress As String = dr.Field(Of String)(TaxReturn_IsConsentEmailRequired.Fields.REPLYTOEMAILADDRESS)
            Dim isEUSTServiceLine As Boolean = dr.Field(Of Boolean)(TaxReturn_IsConsentEmailRequired.Fields.ISEUSTSERVICELINE)

            AddInfo($"Emailing - {clientName} ...", False, False)

            Dim helperResult As Structures.JobHelperResult = SendEmail(
                consentsEmailRemoteServerID,
                taxReturnID,
                taxYear,
                firstName,
                emailAddress,
                clientName,
                workflowTypeName,
                isEUSTServiceLine,
                companyName,
                officePhoneNo,
                replyTodisplayName,
                replyToemailAddress)

            ' An email error is recorded and the loop continues with the next return, skipping
            ' TaxReturn_ConsentEmailSentDateTime.Save for this one.
            If helperResult.IsCriticalError Then
                AddError(helperResult.CriticalErrorMessage)
            Else

                ' The save happens only after a successful send. A failed save stops the job at
                ' once, so later returns in the list are not emailed in this run.
                Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn_ConsentEmailSentDateTime.Save(taxReturnID)

                If Not procResult.Success Then Return Me.Fail(procResult, Nothing)
            End If

        Next

        If Not HasErrors Then

            Dim procResult As ProcResult = RENNONOR.DataLayer.Config_IsTaxReturnConsentEmailRequired.Execute(False)

            If Not procResult.Success Then Return Me.Fail(procResult, Nothing)

        End If

        Return JobCompletionResult

    End Function

    ''' <summary>
    ''' Builds an HTML consent email for one return and sends it through EmailHelper, returning the
    ''' helper's result for Execute to inspect. A missing remote server ID returns an error result
    ''' before anything is built.
    ''' </summary>
    Private Function SendEmail(
        emailRemoteServerID As Integer?,
        taxReturnID As Integer,
        taxYear As Integer,
        firstName As String,
        emailAddress As String,
        clientName As String,
        workflowTypeName As String,
        isEUSTServiceLine As Boolean,
        companyName As String,
        officePhoneNo As String,
        replyTodisplayName As String,
        replyToemailAddress As String
    ) As Structures.JobHelperResult

        If Not emailRemoteServerID.HasValue Then Return New Structures.JobHelperResult($"An error occurred while emailing '{clientName}': The Email Remote Server for this Client Remote Server has not been defined", Nothing, False, Nothing, Nothing)

        ' UrlEncode makes the workflow type name fit for a query value, so "Tax Return" becomes
        ' "Tax+Return" after WT=.
        Dim wizardURL As String = $"{WebHelper.BaseAddress}?WT={System.Web.HttpUtility.UrlEncode(workflowTypeName)}"

        Dim body As New StringBuilder
        body.Append($"<p>Dear {firstName},</p>")
        body.Append($"<p>Thank you for starting your tax questionnaire for Tax Year {taxYear}.</p>")
        body.Append($"<p>To continue with your questionnaire at any time, please login here: <a href=""{wizardURL}"">{wizardURL}</a></p>")
        body.Append($"<p>Thank you for agreeing to our terms, conditions & IRS consents.</p>")
        body.Append($"<p>We've attached a copy to this email for your records.</p>")

        body.Append($"<p>Kind regards,</p>")
        ' When a display name is present, the sign-off names the reply-to person before the
        ' company; otherwise it shows the company alone.
        If replyTodisplayName IsNot Nothing Then
            body.Append($"<p>{replyTodisplayName} | {companyName}</p>")
        Else
            body.Append($"<p>{companyName}</p>")
        End If

        body.Append($"<p>")
        ' The web address uses the company name lowercased with spaces removed, so "North Star"
        ' becomes northstar. This means companyName must not be Nothing.
        body.Append($"<div>Web >> <a>https://www.{companyName.ToLower.Replace(" ", "")}.com</a></div>")

        If replyToemailAddress IsNot Nothing Then
            body.Append($"<div>Email >> {replyToemailAddress}</div>")
        End If

        ' Only the EUST service line shows the office phone. Other service lines get fixed contact
        ' and review links instead.
        If isEUSTServiceLine Then
            body.Append($"<div>Phone >> Tel: {officePhoneNo}</div>")
        Else
            body.Append($"<div>Contact >> <a>https://www.taxservice.example/contact</a></div>")
            body.Append($"<div>Reviews >> <a>https://www.taxservice.example/reviews/</a></div>")
        End If

        body.Append($"<p>")

        Dim factory As New EmailHelper(emailRemoteServerID, Nothing) With {
            .Subject = $"{companyName} - Terms, Conditions & Consents",
            .Body = body.ToString
            }
        ' Replies go to the reply-to address and display name, and the client, named by client
        ' name, is the only recipient.
        factory.AddReplyToRecipient(replyToemailAddress, replyTodisplayName)
        factory.AddRecipient(emailAddress, clientName)

        ' The report for this return is attached first. If attaching fails, nothing is sent, since
        ' the body tells the client a copy is attached.
        Dim helperResult As Structures.JobHelperResult = factory.AttachPDFReport(New DataSubmission.Template.Report(taxReturnID, True))

        If helperResult.IsCriticalError Then Return helperResult

        helperResult = factory.Send(True, Nothing, 2)

        Return helperResult

    End Function

#End Region
End Class
End Namespace
