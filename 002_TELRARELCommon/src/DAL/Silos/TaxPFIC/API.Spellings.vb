Imports System.Runtime.CompilerServices

''' <summary>
''' TaxPFIC.Get with TaxPFICID given as id (a DataSubmission report template's name for it). Only
''' tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module TaxPFICSpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.TaxPFIC.API, id As Integer?, Optional WebUID As Integer? = Nothing) As DAL.Framework.CacheItem
        Return api.Get(TaxPFICID:=id, WebUID:=WebUID)
    End Function

End Module
