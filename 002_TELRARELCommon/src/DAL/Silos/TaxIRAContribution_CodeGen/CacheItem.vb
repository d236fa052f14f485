' Holds one cached TaxIRAContribution_CodeGen result keyed by a nullable TaxReturnID, plus two
' flags that narrow rows by their ISACTIVE and ISNOTACTIVE columns. API.Get reuses the matching
' unexpired item with the latest expiry, or fills a new one from
' usp_GetTaxIRAContribution_CodeGen. It then calls ApplyLinq with the caller's flags. ApplyLinq
' builds a fresh item carrying those flags and a filtered table, so the flags never change the
' cached item and the same cached rows serve every flag combination.
Imports System.Collections.Generic
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxIRAContribution_CodeGen
Public Class CacheItem
   Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Standard Properties"

   Private _TaxReturnID As Integer?


   Public Property TaxReturnID() As Integer?
      Get
         Return _TaxReturnID
      End Get
      Set(value As Integer?)
         _TaxReturnID = value
      End Set
   End Property

   ''' <summary>
   ''' Only TaxReturnID is sent to the stored procedure. IsActive and IsNotActive act solely as
   ''' in-memory filters in ApplyLinq.
   ''' </summary>
   Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
         Return New List(Of SqlParameter) From { _
            ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
      End Get
   End Property

   Private _IsActive As Boolean
   Public Property IsActive() As Boolean
      Get
         Return _IsActive
      End Get
      Set(value As Boolean)
         _IsActive = value
      End Set
   End Property

   Private _IsNotActive As Boolean
   Public Property IsNotActive() As Boolean
      Get
         Return _IsNotActive
      End Get
      Set(value As Boolean)
         _IsNotActive = value
      End Set
   End Property
#End Region

#Region "Linq Properties"

   ''' <summary>
   ''' Built fresh on each read with three entries: the two bit flags, then the TaxReturnID
   ''' parameter taken from SQLParameters.
   ''' </summary>
   Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
         Dim lLinqParams As New List(Of SqlParameter) From { _
            ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive), _
            ParameterHelper.CreateParameter("IsNotActive", SqlDbType.Bit, ParameterDirection.Input, IsNotActive)
            }
         lLinqParams.AddRange(SQLParameters)
         Return lLinqParams
      End Get
   End Property

#End Region


#Region "Constructors"

   Public Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' Runs the base setup through the parameterless constructor before storing the key, which
   ''' API.Get later compares with ExactMatch.
   ''' </summary>
   Public Sub New(TaxReturnID As Integer?)
      Me.New()
      Me.TaxReturnID = TaxReturnID
   End Sub

#End Region

   ''' <summary>
   ''' Returns a new item. Me.MasterData is only read here, never modified.
   ''' </summary>
   Public Function ApplyLinq(
                             IsActive As Boolean,
                             IsNotActive As Boolean
                            ) As CacheItem

      Dim lCacheItem As CacheItem
      ' The flags are set on the new item, not on Me, so the query below reads this call's values
      ' and the cached item keeps its own.
      lCacheItem = New CacheItem(TaxReturnID)
      lCacheItem.IsActive = IsActive
      lCacheItem.IsNotActive = IsNotActive

      '-------------------------------------------------------------'
      '    update any changed lcacheitems from the datalayer code   '
      '            note: this code is usually auto-generated        '
      '-------------------------------------------------------------'

      lCacheItem.CacheItemID = Me.CacheItemID
      ' Only these descriptive fields are copied across; QueryTimeout, MaxRows and Parameters are
      ' not carried to the returned item.
      lCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      lCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      lCacheItem.ProcName = Me.ProcName
      lCacheItem.RootName = Me.RootName
      lCacheItem.RootDisplayName = Me.RootDisplayName
      lCacheItem.IsMaxRows = Me.IsMaxRows

      '-------------------------------------------------------------'

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
         Dim queryResult As IEnumerable(Of DataRow)
         ' Because OrElse short-circuits, a column is read only when its flag is True. A DBNull in
         ' that column makes Field(Of Boolean) throw, and the Catch rewraps the error with the
         ' silo name.
         Try
            ' A flag that is False applies no filter on its column. When both flags are True, a
            ' row must have ISACTIVE and ISNOTACTIVE both set. Example: IsActive True and
            ' IsNotActive False keep only rows where ISACTIVE is 1. ToList evaluates it inside
            ' this Try.
            queryResult = From row In Me.MasterData
                          Where _
                            ((Not lCacheItem.IsActive) OrElse _
                             (lCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso _
                            ((Not lCacheItem.IsNotActive) OrElse _
                             (lCacheItem.IsNotActive AndAlso row.Field(Of Boolean)(Fields.ISNOTACTIVE)))
                          Select row
            queryResult = queryResult.ToList()
         Catch ex As Exception
            Throw New Exception("Linq filtering exception for TaxIRAContribution_CodeGen", ex)
         End Try
         ' CopyToDataTable throws on an empty sequence. For example, IsActive True with no row
         ' having ISACTIVE set gives zero rows, so Clone returns an empty table with the same
         ' columns.
         If queryResult IsNot Nothing AndAlso queryResult.Count > 0 Then
            lCacheItem.MasterData = queryResult.CopyToDataTable
         Else
            lCacheItem.MasterData = Me.MasterData.Clone
         End If

      Else
         ' Copy hands back an independent table with all rows, leaving the cached MasterData
         ' untouched.
         lCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return lCacheItem
      '-------------------------------------------------------------'
      '   Do not refresh LastActivityDateTime when applying linq    '
      '-------------------------------------------------------------'

   End Function

End Class
End Namespace
