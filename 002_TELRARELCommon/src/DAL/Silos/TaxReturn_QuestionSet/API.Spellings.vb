Imports System.Runtime.CompilerServices

''' <summary>
''' TaxReturn_QuestionSet.Get with the question set given as questionSetID (a DataSubmission report
''' template's name for QuestionID). Only tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module TaxReturn_QuestionSetSpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.TaxReturn_QuestionSet.API, questionSetID As Integer?, Optional TaxReturnID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As DAL.Silos.TaxReturn_QuestionSet.CacheItem
        Return api.Get(questionSetID, TaxReturnID, WebUID:=WebUID)
    End Function

End Module
