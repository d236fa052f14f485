Namespace Helpers
    Partial Public Class CaptionHelper

        ''' <summary>
        ''' GetScreenControlCaption under the argument names the report templates give it (the
        ''' caption id as captionID, captionkey, controlID, dAFDOSMAPID, InterviewScreenCaptionID,
        ''' nScreenControlID, questionId or screenFieldID, the spouse flag as isSpouse, spouse or
        ''' bIncludeSpouse, ...), and with the id given as an enum member. A call in the ordinary
        ''' form still goes to the typed GetScreenControlCaption.
        ''' </summary>
        Public Shared Function GetScreenControlCaption(Optional ScreenControlID As Object = Nothing, Optional clientID As Integer? = Nothing,
                                                       Optional taxReturnTypeID As Integer? = Nothing, Optional taxYear As Integer? = Nothing, Optional inclSpouse_IsYes As Boolean? = Nothing,
                                                       Optional workflowTypeID As Integer? = Nothing, Optional isReport As Boolean = False,
                                                       Optional currencyCode As String = Nothing, Optional webUID As Integer? = Nothing,
                                                       Optional captionID As Object = Nothing, Optional captionkey As Object = Nothing, Optional controlID As Object = Nothing,
                                                       Optional dAFDOSMAPID As Object = Nothing, Optional InterviewScreenCaptionID As Object = Nothing, Optional nScreenControlID As Object = Nothing,
                                                       Optional questionId As Object = Nothing, Optional screenFieldID As Object = Nothing,
                                                       Optional Client As Integer? = Nothing, Optional nClientID As Integer? = Nothing,
                                                       Optional TaxReturnType As Integer? = Nothing, Optional nTaxReturnTypeID As Integer? = Nothing,
                                                       Optional nTaxYear As Integer? = Nothing,
                                                       Optional isSpouse As Boolean? = Nothing, Optional spouse As Boolean? = Nothing, Optional bIncludeSpouse As Boolean? = Nothing,
                                                       Optional WorkflowType As Integer? = Nothing, Optional nWorkflowTypeID As Integer? = Nothing,
                                                       Optional IsReportItem As Boolean = False,
                                                       Optional IncludeCaptionHeader As Boolean = False, Optional bUseWorkflowCaptions As Boolean = False,
                                                       Optional showUserCaption As Boolean = False, Optional isRequired As Boolean = False) As String
            ' FirstGiven takes the first non-Nothing value in this order, so ScreenControlID wins
            ' over every alias, and among aliases the earlier one wins: captionkey:=12 with
            ' questionId:=40 gives 12.
            Dim id As Object = FirstGiven(ScreenControlID, captionID, captionkey, controlID, dAFDOSMAPID, InterviewScreenCaptionID, nScreenControlID, questionId, screenFieldID)
            ' CInt turns an enum member into its underlying number and a numeric string into its
            ' value; with no id given at all, CInt(Nothing) is 0. Each other argument takes its
            ' first given spelling in the order shown, the spouse flag is False when none is
            ' given, and the report flag is True if either isReport or IsReportItem is.
            ' IncludeCaptionHeader, bUseWorkflowCaptions, showUserCaption and isRequired are
            ' accepted but not passed on.
            Return GetScreenControlCaption(CInt(id),
                                           If(clientID, If(Client, nClientID)),
                                           If(taxReturnTypeID, If(TaxReturnType, nTaxReturnTypeID)),
                                           If(taxYear, nTaxYear),
                                           If(inclSpouse_IsYes, If(isSpouse, If(spouse, bIncludeSpouse))).GetValueOrDefault,
                                           If(workflowTypeID, If(WorkflowType, nWorkflowTypeID)),
                                           isReport OrElse IsReportItem, currencyCode, webUID)
        End Function

        ''' <summary>
        ''' GetViewCellCaption under the names InterviewScreenDataViewCellId / screenControlID /
        ''' InterviewScreenCaptionID for
        ''' the cell id, Client, TaxReturnType, isSpouse and WorkflowType for the others.
        ''' </summary>
        Public Shared Function GetViewCellCaption(Optional cellID As Object = Nothing, Optional clientID As Integer? = Nothing,
                                                  Optional taxReturnTypeID As Integer? = Nothing, Optional taxYear As Integer? = Nothing, Optional inclSpouse_IsYes As Boolean? = Nothing,
                                                  Optional workflowTypeID As Integer? = Nothing, Optional isReport As Boolean = False,
                                                  Optional currencyCode As String = Nothing, Optional webUID As Integer? = Nothing,
                                                  Optional InterviewScreenDataViewCellId As Object = Nothing, Optional screenControlID As Object = Nothing,
                                                  Optional InterviewScreenCaptionID As Object = Nothing, Optional IncludeCaptionHeader As Boolean = False,
                                                  Optional Client As Integer? = Nothing, Optional TaxReturnType As Integer? = Nothing,
                                                  Optional isSpouse As Boolean? = Nothing, Optional WorkflowType As Integer? = Nothing,
                                                  Optional IsReportItem As Boolean = False, Optional showUserCaption As Boolean = False) As String
            ' Same mapping as above: cellID first, then InterviewScreenDataViewCellId,
            ' screenControlID and InterviewScreenCaptionID; Client, TaxReturnType, isSpouse and
            ' WorkflowType are used only when the primary argument is Nothing, taxYear has no
            ' alias, and IncludeCaptionHeader and showUserCaption are not passed on.
            Return GetViewCellCaption(CInt(FirstGiven(cellID, InterviewScreenDataViewCellId, screenControlID, InterviewScreenCaptionID)), If(clientID, Client), If(taxReturnTypeID, TaxReturnType), taxYear,
                                      If(inclSpouse_IsYes, isSpouse).GetValueOrDefault, If(workflowTypeID, WorkflowType), isReport OrElse IsReportItem, currencyCode, webUID)
        End Function

        ''' <summary>
        ''' Used by both mappers; when every value is Nothing it returns Nothing, which the callers'
        ''' CInt reads as 0.
        ''' </summary>
        Private Shared Function FirstGiven(ParamArray values() As Object) As Object
            Return values.FirstOrDefault(Function(v) v IsNot Nothing)
        End Function

    End Class
End Namespace
