Imports System.Data
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework.CacheCounterHelpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List
''' <summary>
''' Cache entry keyed by property ID. A null ID holds the rental periods of all properties.
''' </summary>
Public Class CacheItem
   Inherits TELRAREL.Common.DAL.Framework.CacheItem

   '---Root key parameters---
   Public Property TaxCapitalGainPropertyID As Integer?
   '------------------------------------

   Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
         'If RootKey isn't set then reader is caching ALL articles (not the article for a set of RootKey parameters).
         'Therefore the API call to this reader should pass in null for all RootKey parameters (or pass nothing at all because null is implicit).
         Return New List(Of SqlParameter) From {
               CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID)
            }
      End Get
   End Property

   ''' <summary>
   ''' Holds the same parameters as SQLParameters in a new list, so callers can add to it without
   ''' changing the SQL set.
   ''' </summary>
   Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
         Dim lst As New List(Of SqlParameter)
         lst.AddRange(SQLParameters) 'Shallow copy
         'If RootKey isn't set then reader is caching ALL articles (not the article for a set of RootKey parameters).
         'Therefore the API call to this reader should pass in null for all RootKey parameters (or pass nothing at all because null is implicit).
         '--------------------------------
         Return lst
      End Get
   End Property

   Public Sub New()
   End Sub

   ''' <summary>
   ''' Get compares this key with ExactMatch, and SQLParameters sends the same value to the
   ''' procedure.
   ''' </summary>
   Public Sub New(ByVal TaxCapitalGainPropertyID As Integer?)
      Me.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
   End Sub

End Class
End Namespace
