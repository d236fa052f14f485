' Sends an internal notification email for each tax return listed by
' RENNONOR.DataLayer.TaxReturn_IsConfirmNotification. Execute first loads the config row and keeps
' one notification address per workflow type in fields. For each return it then builds an HTML
' summary, appends any eligibility review questions and picks the address by workflow type. A
' successful send is followed by a save for that return. Send errors are logged and skipped, and
' an unset address only raises a warning. Config_IsTaxReturnConfirmNotification is executed with
' False only when HasErrors is false after the loop.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models

Namespace Jobs
Public Class TaxReturnNotification
    Inherits BaseJob

#Region "Fields"

    ''' <summary>
    ''' Holds the config result for the current run and is reassigned at the start of each Execute.
    ''' </summary>
    Private _configCacheItem As CacheItem
    ''' <summary>
    ''' The four address fields are filled from the config row in Execute. They are read per return
    ''' when the recipient is chosen by workflow type.
    ''' </summary>
    Dim _FFTaxReturnNotificationEmailAddress As String
    Dim _ETOTaxReturnNotificationEmailAddress As String
    Dim _EUSTTaxReturnNotificationEmailAddress As String
    Dim _TrainingTaxReturnNotificationEmailAddress As String

#End Region

#Region "Constructors"

    Public Sub New(
        jobExecution As JobExecution)

        MyBase.New(jobExecution)

    End Sub

#End Region

#Region "Methods"

    Public Overrides Function Execute() As JobExecutionResult

        _configCacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
        ' The job fails before any email unless the config read succeeds and IsSingleRow holds,
        ' because the addresses below are taken from Rows(0).
        If Not _configCacheItem.Success Then Return Me.Fail(_configCacheItem, False, False, Nothing)
        If Not _configCacheItem.IsSingleRow Then Return Me.Fail(_configCacheItem, True, False, Nothing)
        _FFTaxReturnNotificationEmailAddress = _configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.FFTAXRETURNNOTIFICATIONEMAILADDRESS)
        _ETOTaxReturnNotificationEmailAddress = _configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.ETOTAXRETURNNOTIFICATIONEMAILADDRESS)
        _EUSTTaxReturnNotificationEmailAddress = _configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.EUSTTAXRETURNNOTIFICATIONEMAILADDRESS)
        _TrainingTaxReturnNotificationEmailAddress = _configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.TRAININGTAXRETURNNOTIFICATIONEMAILADDRESS)

        Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.Get

        If Not cacheItem.Success Then Return Me.Fail(cacheItem, False, False, Nothing)

        ' The count is logged first, so three listed returns log "3 TDO Complete Notification
        ' Email(s) to send".
        AddInfo($"{cacheItem.Data.Rows.Count} TDO Complete Notification Email(s) to send", True, True)

        For Each dr As DataRow In cacheItem.Data.Rows

            Dim emailRemoteServerID As Integer? =
                dr.Field(Of Integer?)(TaxReturn_IsConfirmNotification.Fields.COMPOSITEEMAILREMOTESERVERID)
            Dim clientName As String =
                dr.Field(Of String)(TaxReturn_IsConfirmNotification.Fields.CLIENTNAME)
            Dim officeName As String =
                dr.Field(Of String)(TaxReturn_IsConfirmNotification.Fields.OFFICENAME)
            Dim taxReturnFullName As String =
                 dr.Field(Of String)(TaxReturn_IsConfirmNotification.Fields.TAXRETURNFULLNAME)
            Dim workflowTypeID As Integer? =
                 dr.Field(Of Integer?)(TaxReturn_IsConfirmNotification.Fields.WORKFLOWTYPEID)

            'START Email Body
            Dim body As String = $"<div>Client Name: <b>{clientName}</b></div>" +
                $"<div>Client Email: <b>{dr.Field(Of String)(TaxReturn_IsConfirmNotification.Fields.EMAILADDRESS)}</b></div>" +
                $"<div>Client Office: <b>{dr.Field(Of String)(TaxReturn_IsConfirmNotification.Fields.OFFICENAME)}</b></div>" +
                $"<div>Tax Year: <b>{dr.Field(Of Integer?)(TaxReturn_IsConfirmNotification.Fields.TAXYEAR)}</b></div>" +
                $"<div>TDO Version: <b>{dr.Field(Of String)(TaxReturn_IsConfirmNotification.Fields.TAXRETURNTYPENAME)}</b></div>" +
                $"<div>Submission Status: <b>{dr.Field(Of String)(TaxReturn_IsConfirmNotification.Fields.TAXRETURNSTATUSNAME)}</b></div>"

            'FF - If any bespoke questions have been answered in the eligibility review by the Client, these should also be listed (on the Email to the FF Office)
            Dim cacheItem_DSQ As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(
                Nothing,
                dr.Field(Of Integer)(TaxReturn_IsConfirmNotification.Fields.TAXRETURNID),
                True,
                False,
                Nothing,
                Nothing)

            ' The question set is read per return, and a failed read ends the whole job, including
            ' returns not yet processed.
            If Not cacheItem_DSQ.Success Then Return Me.Fail(cacheItem_DSQ, False, False, Nothing)

            ' The question list is appended only when IsNotEmpty reports data, with each
            ' QUESTIONTEXT becoming one bold list item.
            If GeneralHelpers.IsNotEmpty(cacheItem_DSQ.Data) Then
                body &= "<br>"
                body &= $"<div>FF Eligibility Review Questions:</div>"
                body &= $"<ul>"
                For Each dr2 As DataRow In cacheItem_DSQ.Data.Rows
                    body &= $"<li><b>{dr2.Field(Of String)(TaxReturn_QuestionSet.Fields.QUESTIONTEXT)}</b></li>"
                Next
                body &= $"</ul>"
            End If

            Dim emailAddress As String = ""
            ' The recipient depends only on workflowTypeID, matched against the FF, ETO, EUST and
            ' Training values of WorkflowTypes.
            Select Case workflowTypeID
                Case CType(WorkflowTypes.FF, Integer)
                    emailAddress = _FFTaxReturnNotificationEmailAddress
                Case CType(WorkflowTypes.ETO, Integer)
                    emailAddress = _ETOTaxReturnNotificationEmailAddress
                Case CType(WorkflowTypes.EUST, Integer)
                    emailAddress = _EUSTTaxReturnNotificationEmailAddress
                Case CType(WorkflowTypes.Training, Integer)
                    emailAddress = _TrainingTaxReturnNotificationEmailAddress
            End Select

            If emailAddress IsNot Nothing Then

                Dim helperResult As Structures.JobHelperResult = SendEmail(
                    emailRemoteServerID.Value,
                    emailAddress,
                    body,
                    officeName)

                ' A send error is recorded with the return and office names, and Continue For
                ' skips the save for this return.
                If helperResult.IsCriticalError Then

                    AddError($"{taxReturnFullName}: An error occurred while sending Notification Email to {officeName}:{vbNewLine}{vbNewLine}{helperResult.CriticalErrorMessage}")
                    Continue For

                Else

                    AddInfo($"{taxReturnFullName}: Notification Email sent to {officeName}", False, False)

                    ' After a successful send, False is saved for this return through
                    ' TaxReturn_IsConfirmNotification.Save. A failed save ends the job.
                    Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.Save(
                        False,
                        dr.Field(Of Integer)(TaxReturn_IsConfirmNotification.Fields.TAXRETURNID))

                    If Not procResult.Success Then Return Me.Fail(procResult, Nothing)

                End If

            Else
                ' An unset address is reported through AddWarning rather than AddError, and
                ' nothing is saved for the return.
                AddWarning($"{taxReturnFullName}: Notification Email Address has not been configured for {officeName}", True)
            End If

        Next

        ' This runs only when HasErrors is false once every listed return has been handled.
        If Not HasErrors Then

            Dim procResult As ProcResult = RENNONOR.DataLayer.Config_IsTaxReturnConfirmNotification.Execute(False)

            If Not procResult.Success Then Return Me.Fail(procResult, Nothing)

        End If

        Return JobCompletionResult

    End Function

    ''' <summary>
    ''' Sends the prepared body to one recipient with no display name, using the office name in the
    ''' subject, so office "North" gives "North TDO Submitted". The helper result is returned
    ''' unchanged.
    ''' </summary>
    Private Function SendEmail(
        emailRemoteServerID As Integer,
        emailAddress As String,
        body As String,
        officeName As String
    ) As Structures.JobHelperResult

        Dim factory As New EmailHelper(emailRemoteServerID, Nothing) With {
            .Subject = $"{officeName} TDO Submitted",
            .Body = body
            }

        factory.AddRecipient(emailAddress, Nothing)

        Dim helperResult As Structures.JobHelperResult = factory.Send(True, Nothing, 2)

        Return helperResult

    End Function

#End Region
End Class
End Namespace
