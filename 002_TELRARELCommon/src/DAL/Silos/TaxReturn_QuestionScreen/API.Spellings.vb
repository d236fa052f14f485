Imports System.Runtime.CompilerServices

''' <summary>
''' TaxReturn_QuestionScreen.Get under the argument names the DataSubmission report templates give
''' it: the return as tid, ReturnID, _taxReturnID or nTaxReturnID; the screen as screenID, pageID,
''' aFDOSID, questionScreenTypeID, AnswerSpecID, scrQuestionSetID, TaxReturnMenuSectionID,
''' _screenID or nScreenSectionID; an unused leading id, pk or TenantID. Only tried when the API's
''' own Get does not take the arguments.
''' </summary>
Friend Module TaxReturn_QuestionScreenSpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.TaxReturn_QuestionScreen.API, Optional id As Object = Nothing,
                          Optional TaxReturnID As Integer? = Nothing, Optional QuestionScreenID As Integer? = Nothing, Optional WebUID As Integer? = Nothing,
                          Optional pk As Object = Nothing, Optional TenantID As Object = Nothing,
                          Optional tid As Integer? = Nothing, Optional ReturnID As Integer? = Nothing, Optional _taxReturnID As Integer? = Nothing, Optional nTaxReturnID As Integer? = Nothing,
                          Optional screenID As Integer? = Nothing, Optional pageID As Integer? = Nothing, Optional aFDOSID As Integer? = Nothing,
                          Optional questionScreenTypeID As Integer? = Nothing, Optional AnswerSpecID As Integer? = Nothing, Optional scrQuestionSetID As Integer? = Nothing,
                          Optional TaxReturnMenuSectionID As Integer? = Nothing, Optional _screenID As Integer? = Nothing, Optional nScreenSectionID As Integer? = Nothing) As DAL.Silos.TaxReturn_QuestionScreen.CacheItem
        Return api.Get(Nothing, If(TaxReturnID, If(tid, If(ReturnID, If(_taxReturnID, nTaxReturnID)))),
                       If(QuestionScreenID, If(screenID, If(pageID, If(aFDOSID, If(questionScreenTypeID, If(AnswerSpecID, If(scrQuestionSetID, If(TaxReturnMenuSectionID, If(_screenID, nScreenSectionID))))))))),
                       WebUID)
    End Function

End Module
