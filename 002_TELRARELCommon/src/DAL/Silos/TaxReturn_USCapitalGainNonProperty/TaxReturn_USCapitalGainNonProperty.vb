' Holds a cache entry keyed by tax return whose MasterData table can be narrowed for one web user,
' and names the columns that table carries. ApplyLinq builds a new CacheItem and copies the
' entry's metadata into it. It then fills that copy's MasterData with either the rows whose
' CLIENTID the user may access or a full copy when no user is given, so the stored table is never
' changed.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_USCapitalGainNonProperty

    ''' <summary>
    ''' Contains summary data for display purposes. Data is filtered from the Master Table
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The only filter key for this entry; it is handed to ParameterHelper.CreateParameter as
        ''' is, and ApplyLinq carries it into the copy.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' Builds a new list of new parameter objects on every read, so each command gets its own
        ''' set; one SqlParameter cannot sit in two commands' parameter collections at once.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list that holds the parameter objects from one SQLParameters read; no
        ''' lookup parameters are added.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                'Same as Params + any lookups that are used to pickup Relationship ID
                Dim p1 As New List(Of SqlParameter)
                p1.AddRange(SQLParameters)

                Return p1
            End Get
        End Property

        ''' <summary> For Json Serialisation </summary>
        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)

            MyBase.New()

            Me.TaxReturnID = TaxReturnID

        End Sub

        ''' <summary>
        ''' Only the metadata assigned below is carried into the new item, and the table is always a
        ''' new DataTable, so filtering never removes rows from this cached entry.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim item As New CacheItem(TaxReturnID)
            item.CacheItemID = Me.CacheItemID
            item.CacheExpiryMins = Me.CacheExpiryMins
            item.ExpiryDateTime = Me.ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows

            'People Filtering
            Dim accessibleClientList As New List(Of Integer?)
            ' Distinct CLIENTID values from the row security lookup for this user; with no WebUID
            ' the list stays empty.
            If WebUID.HasValue Then accessibleClientList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

            'Filtering
            If WebUID.HasValue Then

                Dim newmasterQuery As IEnumerable(Of DataRow)
                Try
                    ' A row with a null CLIENTID always passes, and a row with a value passes only
                    ' if that value is in the accessible list. Example: with accessible {3, 7},
                    ' rows whose CLIENTID is 3, 5 and null keep 3 and null.
                    newmasterQuery = From row In Me.MasterData
                                     Where If(WebUID.HasValue,
                                              If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue,
                                                 accessibleClientList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                                 True),
                                              True)
                                     Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_USCapitalGainNonProperty", ex)
                End Try

                Dim newmasterTable As DataTable
                ' CopyToDataTable throws on an empty sequence, so when no row passes, Clone gives
                ' an empty table with the same columns. The lazy query runs once for Count and
                ' again for the copy.
                If newmasterQuery IsNot Nothing _
                AndAlso newmasterQuery.Count > 0 Then newmasterTable = newmasterQuery.CopyToDataTable _
                Else newmasterTable = Me.MasterData.Clone

                item.MasterData = newmasterTable

            Else
                ' With no user to filter for, Copy duplicates schema and rows so callers cannot
                ' change the cached table.
                item.MasterData = Me.MasterData.Copy
            End If

            Return item

        End Function

    End Class


    ''' <summary>
    ''' Column names of the rows this entry holds; ApplyLinq reads CLIENTID through it.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USCAPITALGAINNONPROPERTYYNANSWERID As String = "USCAPITALGAINNONPROPERTYYNANSWERID"
        Public HASTAXRETURNFILE_USCAPITALGAINNONPROPERTY As String = "HASTAXRETURNFILE_USCAPITALGAINNONPROPERTY"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

    End Module

End Namespace
