' Sends an engagement letter email for one client row chosen in the engagement letter list.
' SendEmail_EngagementLetter first loads the single configuration row for the intro text and CC
' address. It then loads the row's office for link texts, URLs, signature and region flags, and
' finally the client's price list for the row's calendar year. Each step stops at the first
' problem and returns a result object. That is CustomMethodError for a failed data call or send,
' CustomMethodSingleRowDataError when a lookup is not one row, and CustomMethodValidation for
' missing setup. Only when every check passes is the body built and sent.
Imports RalnoRo.WinForms.Constants

Namespace EngagementLetter.List

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Function SendEmail_EngagementLetter(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As Common.Structures.ICustomMethodResult

            Dim f = _cfg.Fields

            ' Every validation message starts with this prefix and a line break, so a missing
            ' client email reads as the prefix followed by "This Client has no email address" on
            ' the next line.
            Dim errAtLeastOne As String = String.Format("{0} sending the Engagement Letter email:{1}", "An error occurred while", vbCrLf)

            ' Both guards run before Rows(0) is read, so an empty or multi-row configuration
            ' result never reaches the field reads below.
            Dim result As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.Config.Get()
            If Not result.Success Then Return New Common.Structures.CustomMethodError(result)
            If Not result.IsSingleRow Then Return New Common.Structures.CustomMethodSingleRowDataError(result)

            ' Field(Of String) gives Nothing for a database null, which is what the Is Nothing
            ' checks test; the CC address is read here but, unlike the intro text, is not checked.
            Dim engagementLetterEmailIntroText = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Config.Fields.EngagementLetterEmailIntroText)
            Dim engagementLetterCCEmailAddress = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Config.Fields.EngagementLetterCCEmailAddress)

            If engagementLetterEmailIntroText Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}No Introduction Text has been set for Engagement Letters", errAtLeastOne))
            End If

            ' result is reused: from here it holds the office row for the grid row's OfficeID, and
            ' later the price list, which is the data the service loop reads.
            result = Common.Helpers.RENNONOR.DataLayer.Office.Get(row.Value(Fields.Grid_Columns.OfficeID))
            If Not result.Success Then Return New Common.Structures.CustomMethodError(result)
            If Not result.IsSingleRow Then Return New Common.Structures.CustomMethodSingleRowDataError(result)

            Dim engagementLetterAcceptanceText = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Office.Fields.EngagementLetterAcceptanceText)
            Dim engagementLetterAcceptanceURL = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Office.Fields.EngagementLetterAcceptanceURL)

            Dim engagementLetterInformationText = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Office.Fields.EngagementLetterInformationText)
            Dim engagementLetterInformationURL = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Office.Fields.EngagementLetterInformationURL)

            Dim engagementLetterTermsText = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Office.Fields.EngagementLetterTermsText)
            Dim engagementLetterTermsURL = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Office.Fields.EngagementLetterTermsURL)

            Dim emailSignature = result.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Office.Fields.EmailSignature)

            ' These flags only add tax wording to the total line. Field(Of Boolean) cannot return
            ' Nothing, so a database null in either column raises an exception instead of reading
            ' as False.
            Dim isUStDubai = result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.Office.Fields.IsEUstDubai)
            Dim isUStMelbourne = result.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.Office.Fields.IsEUstMelbourne)

            ' The checks run in a fixed order and return on the first failure: acceptance URL,
            ' then information URL, terms URL and signature. An office missing several settings
            ' reports only the first. The link display texts are not checked.
            If engagementLetterAcceptanceURL Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}No Acceptance URL has been set for this Office", errAtLeastOne))
            End If

            If engagementLetterInformationURL Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}No Information URL has been set for this Office", errAtLeastOne))
            End If

            If engagementLetterTermsURL Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}No Terms of Business URL has been set for this Office", errAtLeastOne))
            End If

            If emailSignature Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}No email signature has been set for this Office", errAtLeastOne))
            End If

            Dim clientName As String = row.Value(Fields.Grid_Columns.ClientName)
            Dim clientRef As String = row.Value(Fields.Grid_Columns.ClientRef)
            Dim clientEmailAddress As String = row.Value(Fields.Grid_Columns.ClientEmailAddress)
            Dim taxContactEmailAddress As String = row.Value(Fields.Grid_Columns.TaxContactEmailAddress)
            Dim taxContactUserDisplayName As String = row.Value(Fields.Grid_Columns.TaxContactUserDisplayName)
            Dim calendarYear As Integer = row.Value(Fields.Grid_Columns.CalendarYear)

            If clientEmailAddress Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}This Client has no email address", errAtLeastOne))
            End If

            If taxContactUserDisplayName Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}This Client has no Tax Contact", errAtLeastOne))
            End If

            If taxContactEmailAddress Is Nothing Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}This Tax Contact has no email address", errAtLeastOne))
            End If

            ' An inactive tax contact blocks sending even when a name and email address are
            ' present, since that contact becomes the reply-to address.
            If Not row.Value(Fields.Grid_Columns.TaxContactIsActive) Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}This Client's Tax Contact is inactive", errAtLeastOne))
            End If

            ' Unlike the earlier lookups, several rows are expected here, one per service line;
            ' only an empty result is rejected.
            result = Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.Get(calendarYear, row.Value(Fields.Grid_Columns.ClientID), True)
            If Not result.Success Then Return New Common.Structures.CustomMethodError(result)

            If result.IsEmpty Then
                Return New Common.Structures.CustomMethodValidation(String.Format("{0}This Client has no Service Fees", errAtLeastOne))
            End If

            ' Replies go to the tax contact, and the configured CC address is copied on every
            ' letter.
            Dim email As New Common.Helpers.EmailHelper(6)
            email.AddRecipient(clientEmailAddress, clientName)
            email.AddReplyToRecipient(taxContactEmailAddress, taxContactUserDisplayName)
            email.AddCCRecipient(engagementLetterCCEmailAddress)

            email.Subject = "Tax Engagement Letter"

            Dim body As New Text.StringBuilder
            body.AppendLine(String.Format("Dear {0}, ", clientName))
            body.AppendLine()

            body.AppendLine("<b>US Income Tax Services</b>")
            body.AppendLine()

            body.AppendLine(engagementLetterEmailIntroText)
            body.AppendLine()

            body.AppendLine(String.Format("Client Name: {0}", clientName))
            body.AppendLine(String.Format("Client Ref: {0}", clientRef))
            body.AppendLine()

            body.AppendLine("<b>Anticipated Services</b>")
            body.Append("<ul>")

            ' Each price row becomes one list item. A zero price prints "included", anything else
            ' "@ " plus the stored price text. For example, tax year text TY1, project type
            ' Return, quantity 2 and price 0 give an item reading "Tax Year TY1 - Return ( 2
            ' included )".
            For Each priceRow As DataRow In result.Data.Rows
                Dim taxYearText As String = priceRow.Field(Of String)(Common.DAL.Silos.ClientPrice_List.Fields.TaxYearText)
                Dim projectTypeName As String = priceRow.Field(Of String)(Common.DAL.Silos.ClientPrice_List.Fields.ProjectTypeName)
                Dim itemQty As Integer = priceRow.Field(Of Integer)(Common.DAL.Silos.ClientPrice_List.Fields.ItemQty)
                Dim clientPrice As String

                If priceRow.Field(Of Decimal)(Common.DAL.Silos.ClientPrice_List.Fields.ClientPrice) = 0 Then
                    clientPrice = "included"
                Else
                    clientPrice = "@ " & priceRow.Field(Of String)(Common.DAL.Silos.ClientPrice_List.Fields.ClientPriceText)
                End If

                body.Append(String.Format("<li> Tax Year {0} - {1} ( {2} {3} )</li>", taxYearText, projectTypeName, itemQty, clientPrice))
            Next
            body.Append("</ul>")

            ' The total is the grid row's full price text, not a sum of the items above. Both
            ' suffixes can apply, so with both flags set the line ends "excluding VAT excluding
            ' GST".
            body.AppendLine(String.Format("<b>Total estimated fees</b> {0}{1}{2}", row.Value(Fields.Grid_Columns.TotalClientFullPriceText), If(isUStDubai, " excluding VAT", ""), If(isUStMelbourne, " excluding GST", "")))
            body.AppendLine()

            body.AppendLine(String.Format("Please click this link to <a href=""{0}"">{1}</a>", engagementLetterAcceptanceURL, engagementLetterAcceptanceText))
            body.AppendLine()

            body.AppendLine("<b>Engagement Information</b>")
            body.AppendLine("Read our process and general information by clicking on the link:")
            body.AppendLine(String.Format("<a href=""{0}"">{1}</a>", engagementLetterInformationURL, engagementLetterInformationText))
            body.AppendLine()

            body.AppendLine("<b>Terms of Business</b>")
            body.AppendLine("View our terms of business by clicking on this link:")
            body.AppendLine(String.Format("<a href=""{0}"">{1}</a>", engagementLetterTermsURL, engagementLetterTermsText))
            body.AppendLine()

            ' The letter is signed with the tax contact's display name, and the office signature
            ' follows unchanged after two blank lines.
            body.AppendLine("Thanks,")
            body.AppendLine()
            body.AppendLine(String.Format("{0}", taxContactUserDisplayName))

            body.AppendLine()
            body.AppendLine()
            body.Append(emailSignature)

            email.Body = body.ToString


            ' Only a critical error counts as failure; any other send outcome returns success.
            Dim sendResult As Common.Structures.JobHelperResult = email.Send(True)

            If sendResult.IsCriticalError Then Return New Common.Structures.CustomMethodError(sendResult)

            Return New Common.Structures.CustomMethodSuccess

        End Function

    End Class

End Namespace
