' Lets callers check by ID whether a TaxCompany_List result is still held in the cache, through a
' default indexer on the API.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCompany_List

    Partial Public Class API

        ''' <summary>
        ''' Returns True only when exactly one item has this ID. An expired item still counts until
        ''' a later Get removes it.
        ''' </summary>
        Public ReadOnly Default Property CacheExists(id As Long) As Boolean
            Get
                Return 1 = (From item In CacheItemList
                            Where item.CacheItemID = id).Count

            End Get

        End Property

    End Class

End Namespace
