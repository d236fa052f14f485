' Holds the cached result of one TaxReturn_NonUSDividend query, keyed only by a nullable
' TaxReturnID, and turns that key into the stored procedure's parameter list. ApplyLinq produces
' the per-caller view: it copies the cache metadata into a new item and fills its MasterData with
' new tables, so the cached table itself is never handed out. When a WebUID is given, rows are
' limited to the clients that user may see. The Fields module supplies the column names used to
' read the result rows.
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSDividend
    Public Class CacheItem : Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Properties "
        ''' <summary>
        ''' The only query key. A null value is still passed to the procedure as the TaxReturnID
        ''' parameter.
        ''' </summary>
        Public Property TaxReturnID As Integer?
#End Region

#Region " SQL Parameters "
        ''' <summary>
        ''' Builds a new list on every read, so callers can add to or reuse the returned list
        ''' without affecting this item.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim Parameters As New List(Of SqlParameter)
                Parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Return Parameters
            End Get
        End Property

        ''' <summary>
        ''' Currently returns the same parameters as SQLParameters, copied into a separate list.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Parameters As New List(Of SqlParameter)
                Parameters.AddRange(SQLParameters)
                Return Parameters
            End Get
        End Property
#End Region

#Region " Constructors "
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Chains to the parameterless constructor so the base initialisation runs before the key
        ''' is set.
        ''' </summary>
        Public Sub New(TaxReturnID As Integer?)
            Me.New
            Me.TaxReturnID = TaxReturnID
        End Sub
#End Region

#Region " Linq Code "
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem
            Dim appliedItem = New CacheItem(TaxReturnID)

            'set the base properties
            appliedItem.CacheItemID = CacheItemID
            appliedItem.CacheExpiryMins = CacheExpiryMins
            appliedItem.ExpiryDateTime = ExpiryDateTime
            appliedItem.ProcName = ProcName
            appliedItem.RootName = RootName
            appliedItem.RootDisplayName = RootDisplayName
            appliedItem.IsMaxRows = IsMaxRows

            ' Stays empty when there is no WebUID, but it is only read inside the WebUID branch
            ' below.
            Dim AllowedClients As New List(Of Integer?)

            'RowSecurity Prep
            If WebUID.HasValue Then
                ' Reduces the user's row security rows to the distinct client ids that user is
                ' allowed to see.
                AllowedClients = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(, WebUID, , True).Data, RowSecurity.Fields.CLIENTID)
            End If

            'RowSecurity Filter
            If WebUID.HasValue Then
                'THIS DATATABLE IS field/exists COMPATIBLE - no data protection
                'do field and exists compatible linq queries (with data protection and where the field is in a parent or non specific table)
                Dim ResultRowsEnumer As IEnumerable(Of DataRow)
                Try
                    ' Rows with a null CLIENTID are always kept; other rows are kept only if their
                    ' client is allowed. For example, with allowed clients {5, 7}, rows for client
                    ' 5 and null are kept and a row for client 9 is dropped.
                    ResultRowsEnumer = (From row In Me.MasterData
                                        Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, AllowedClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                        Select row)
                Catch ex As Exception
                    Throw New System.Exception("Linq filtering exception for TaxReturn_NonUSDividend", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows pass, Clone is used
                ' instead to give an empty table with the same columns.
                If ResultRowsEnumer IsNot Nothing AndAlso ResultRowsEnumer.Count > 0 Then
                    appliedItem.MasterData = ResultRowsEnumer.CopyToDataTable
                Else
                    appliedItem.MasterData = Me.MasterData.Clone
                End If
            Else
                'Not row security user join
                appliedItem.MasterData = Me.MasterData.Copy
            End If

            Return appliedItem
        End Function
#End Region

    End Class

#Region " Fields "
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public NONUSDIVIDENDYNANSWERID As String = "NONUSDIVIDENDYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public HASTAXDIVIDEND_NONUS As String = "HASTAXDIVIDEND_NONUS"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module
#End Region

End Namespace
