Imports System.Runtime.CompilerServices

''' <summary>
''' YNAnswer.Get under the argument names the DataSubmission report templates give it: the answer
''' as id, pk, ynaid or vYNAnswerID, with flags (suppressErrors, activeIDOnly, isCategory,
''' includeNotSet, bTranslate) that the procedure has no parameter for; the templates pass each as
''' False. Only tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module YNAnswerSpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.YNAnswer.API, Optional IsYes As Boolean = False, Optional YNAnswerID As Integer? = Nothing,
                          Optional IsNotUnsure As Boolean = False, Optional WebUID As Integer? = Nothing,
                          Optional id As Integer? = Nothing, Optional pk As Integer? = Nothing, Optional ynaid As Integer? = Nothing, Optional vYNAnswerID As Integer? = Nothing,
                          Optional suppressErrors As Boolean = False, Optional activeIDOnly As Boolean = False, Optional isCategory As Boolean = False,
                          Optional includeNotSet As Boolean = False, Optional bTranslate As Boolean = False) As DAL.Silos.YNAnswer.CacheItem
        Return api.Get(IsYes, If(YNAnswerID, If(id, If(pk, If(ynaid, vYNAnswerID)))), IsNotUnsure, WebUID)
    End Function

End Module
