' Holds the keys of one currency request together with the cached result table, and builds the
' stored procedure parameters from those keys. Through ApplyLinq it derives a narrower result from
' a broader cached table.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Currency
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property CurrencyID As Integer?
    Public Property IsClientPrice As Boolean
    Public Property IsNotUSD As Boolean
#End Region

#Region "Supporting Methods and Sub-Classes"
    Sub New()
        MyBase.New()
    End Sub

    Sub New(CurrencyID As Integer?, IsClientPrice As Boolean, IsNotUSD As Boolean)
        Me.CurrencyID = CurrencyID
        Me.IsClientPrice = IsClientPrice
        Me.IsNotUSD = IsNotUSD
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Built anew on each read from the current key values, so changing a key changes the
    ''' parameters sent.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, Me.CurrencyID),
                ParameterHelper.CreateParameter("IsClientPrice", SqlDbType.Bit, ParameterDirection.Input, Me.IsClientPrice),
                ParameterHelper.CreateParameter("IsNotUSD", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotUSD)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim ret As New List(Of SqlClient.SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Copies the cached metadata into a new item that carries the requested keys, then filters
    ''' this item's MasterData into a separate table.
    ''' </summary>
    Public Function ApplyLinq(ByVal CurrencyID As Integer?, ByVal IsClientPrice As Boolean, ByVal IsNotUSD As Boolean) As CacheItem
        Dim ret As New CacheItem(Me.CurrencyID, Me.IsClientPrice, Me.IsNotUSD)
        ret.CurrencyID = CurrencyID
        ret.IsClientPrice = IsClientPrice
        ret.IsNotUSD = IsNotUSD
        ret.CacheItemID = Me.CacheItemID
        ret.CacheExpiryMins = Me.CacheExpiryMins
        ret.ExpiryDateTime = Me.ExpiryDateTime
        ret.ProcName = Me.ProcName
        ret.RootName = Me.RootName
        ret.RootDisplayName = Me.RootDisplayName
        ret.IsMaxRows = Me.IsMaxRows
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim result As IEnumerable(Of DataRow)
            Try
                ' A Nothing CurrencyID keeps every id, and any other value keeps only the matching
                ' CURRENCYID. A True flag keeps only rows whose column is True, while a False flag
                ' keeps rows either way, so IsClientPrice True with IsNotUSD False keeps
                ' client-price rows of both USD kinds.
                result = (From row In Me.MasterData Where (If(ret.CurrencyID Is Nothing, True, If(ret.CurrencyID Is Nothing, False, row.Field(Of Integer?)(Fields.CURRENCYID) = ret.CurrencyID))) AndAlso (If(ret.IsClientPrice = True, ret.IsClientPrice = True AndAlso row.Field(Of Boolean)(Fields.ISCLIENTPRICE) = True, True)) AndAlso (If(ret.IsNotUSD = True, ret.IsNotUSD = True AndAlso row.Field(Of Boolean)(Fields.ISNOTUSD) = True, True)) Select row)
                ' ToList runs the query inside the Try, so column or cast errors are wrapped with
                ' the currency context.
                result = result.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Currency", ex)
            End Try

            If result IsNot Nothing AndAlso result.Count > 0 Then
                ret.MasterData = result.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so an empty result becomes a
                ' schema-only clone instead.
                ret.MasterData = Me.MasterData.Clone()
            End If
        Else
            ret.MasterData = Me.MasterData.Copy()
        End If
        Return ret
    End Function

#End Region
End Class
End Namespace
