Imports System.Runtime.CompilerServices

''' <summary>
''' TaxSelfEmployment_USSimpleList.Get with TaxReturnID given as tid (a DataSubmission report template's name for it). Only
''' tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module TaxSelfEmployment_USSimpleListSpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.TaxSelfEmployment_USSimpleList.API, tid As Integer?, Optional WebUID As Integer? = Nothing) As DAL.Framework.CacheItem
        Return api.Get(TaxReturnID:=tid, WebUID:=WebUID)
    End Function

End Module
