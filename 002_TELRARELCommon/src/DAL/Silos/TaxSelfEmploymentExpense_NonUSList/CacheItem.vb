' Holds a cached TaxSelfEmploymentExpense_NonUSList result keyed by an optional TaxReturnID and
' TaxSelfEmploymentID, both sent as stored-procedure parameters through SQLParameters. API.Get may
' reuse a cached item whose TaxSelfEmploymentID is empty, which covers a whole tax return. It then
' calls ApplyLinq with the requested TaxSelfEmploymentID, which returns a new item narrowed to
' that employment while the cached item stays unchanged.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Framework
Imports System.Data.SqlDbType
Imports System.Data
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSList
Public Class CacheItem
  Inherits TELRAREL.Common.DAL.Framework.CacheItem

  ' Generic
  Public Property TaxReturnID As Int32?
  Public Property TaxSelfEmploymentID As Int32?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
            Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
            Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID)
          }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim localParams As New List(Of SqlParameter)
      localParams.AddRange(SQLParameters)
      Return localParams
    End Get
  End Property
  Public Sub New()
  End Sub
  Public Sub New(TaxReturnID As Int32?, TaxSelfEmploymentID As Int32?)
    Me.TaxReturnID = TaxReturnID
    Me.TaxSelfEmploymentID = TaxSelfEmploymentID
  End Sub

  ''' <summary>
  ''' Apply any LINQ filtering parameters to MasterData to provide a view to the consumer
  ''' </summary>
  Public Function ApplyLinq(TaxSelfEmploymentID As Int32?) As CacheItem

    ' The new item starts from this item's keys and then takes the requested TaxSelfEmploymentID,
    ' so the view reports what was asked for.
    Dim ci As New CacheItem(TaxReturnID, Me.TaxSelfEmploymentID)
    ci.TaxSelfEmploymentID = TaxSelfEmploymentID

    ci.CacheItemID = CacheItemID
    ci.CacheExpiryMins = CacheExpiryMins
    ci.ExpiryDateTime = ExpiryDateTime
    ci.ProcName = ProcName
    ci.RootName = RootName
    ci.RootDisplayName = RootDisplayName
    ci.IsMaxRows = IsMaxRows

    ' LinqParameters always holds the two SQLParameters entries, so this branch runs on every
    ' call.
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim filteredDT As IEnumerable(Of DataRow) = Nothing

      Try
        ' An empty requested ID keeps every row, and otherwise only equal IDs pass; for example, a
        ' request for 12 keeps rows with 12 and drops rows with 15 or null.
        filteredDT =
              From row In MasterData.AsEnumerable
              Where If(ci.TaxSelfEmploymentID IsNot Nothing,
                            If(ci.TaxSelfEmploymentID Is Nothing,
                                False,
                                row.Field(Of Int32?)(Fields.TAXSELFEMPLOYMENTID) = ci.TaxSelfEmploymentID),
                        True)
              Select row
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for TaxSelfEmploymentExpense_NonUSList", ex)
      End Try

      ' When nothing matches, the caller gets a Clone with the columns and no rows, since
      ' CopyToDataTable throws on an empty sequence.
      If filteredDT IsNot Nothing AndAlso filteredDT.Count > 0 Then
        ci.MasterData = filteredDT.CopyToDataTable
      Else
        ci.MasterData = MasterData.Clone()
      End If
    Else
      ci.MasterData = MasterData.Copy()
    End If

    Return ci
  End Function

End Class


End Namespace
