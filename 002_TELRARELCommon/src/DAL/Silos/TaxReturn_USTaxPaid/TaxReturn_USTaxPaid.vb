' Keeps one cached result set keyed by an optional tax return ID and makes copies of it filtered
' for each user. CacheItem builds the procedure parameter list from its key. ApplyLinq returns a
' new item with the same cache metadata, whose MasterData keeps only rows whose CLIENTID the web
' user's row security allows, or every row when no WebUID is given. The Fields module holds the
' column name strings used to read those rows by name.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Framework.ProcResult
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USTaxPaid

    ''' <summary>
    ''' Extends the framework cache item with one key, which both builds the procedure's parameters
    ''' and matches cached entries.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "4. Properties"

        Public Property TaxReturnID As Integer?

#End Region

#Region "5. All Stored Procedure Parameters List"

        ''' <summary>
        ''' Each read builds a new list holding one input parameter that carries the current
        ''' TaxReturnID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                     ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a new list, so a caller can add further parameters without
        ''' changing the base list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim listOfParams As New List(Of SqlParameter)
                listOfParams.AddRange(SQLParameters)
                Return listOfParams
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            MyBase.New()

            'Initialise values
            Me.TaxReturnID = TaxReturnID
        End Sub

#End Region

#Region "6. Append Class With Linq"

        Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            ' The result is a new item built from this key plus copied metadata, so per-user
            ' filtering never alters the cached original.
            Dim newCacheItem As CacheItem = New CacheItem(TaxReturnID)

            'Copy original cache properties
            newCacheItem.CacheItemID = Me.CacheItemID
            newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
            newCacheItem.ProcName = Me.ProcName
            newCacheItem.RootName = Me.RootName
            newCacheItem.RootDisplayName = Me.RootDisplayName
            newCacheItem.IsMaxRows = Me.IsMaxRows

            'Linq filtering events - row security and Choice/pick list items
            Dim applicableSecurities As List(Of Integer?) = New List(Of Integer?)

            ' Fetches the client IDs the user may see once, before the query, so each row test is
            ' only a list lookup. Example: if row security returns clients 5 and 9,
            ' applicableSecurities becomes {5, 9}.
            If WebUID.HasValue Then
                applicableSecurities = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    'Row Security linq filtering
                    rows = (From row In MasterData
                            Where If(WebUID Is Nothing, True, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, applicableSecurities.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True))
                            Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_USTaxPaid", ex)
                End Try

                ' A row is kept when its CLIENTID is null or is in applicableSecurities; with {5,
                ' 9}, rows with 5 or null stay and a row with 7 is dropped. The query is deferred
                ' and actually runs when Count enumerates it.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    newCacheItem.MasterData = rows.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so when no row survives, Clone
                    ' gives an empty table with the same columns instead.
                    newCacheItem.MasterData = MasterData.Clone
                End If
            Else
                'No need for row security filtering, just copy original data table
                newCacheItem.MasterData = MasterData.Copy
            End If

            Return newCacheItem
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Column names as the procedure returns them, read with row.Field(Of T)(name).
    ''' </summary>
    Public Module Fields

#Region "10. Fields"

        Public CLIENTID As String = "CLIENTID"
        Public IRSYNANSWERID As String = "IRSYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USSTATETAXYNANSWERID As String = "USSTATETAXYNANSWERID"
        Public USTAXYNANSWERID As String = "USTAXYNANSWERID"
        Public HASTAXPAYMENT_IRS As String = "HASTAXPAYMENT_IRS"
        Public HASTAXPAYMENT_USSTATE As String = "HASTAXPAYMENT_USSTATE"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public USTAXPRIORYEAROVERPAYMENTAMT As String = "USTAXPRIORYEAROVERPAYMENTAMT"
        Public HASPROFORMADATA As String = "HASPROFORMADATA"


#End Region

    End Module

End Namespace
