' Holds a cached FEIE tax-return result keyed by an optional tax return ID, and produces per-user
' views of it. SQLParameters builds the TaxReturnID input parameter. ApplyLinq copies this entry's
' settings into a new CacheItem and gives it only the MasterData rows whose client the web user
' may see, or the whole table when no user is given.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.BO.Silos

Namespace DAL.Silos.TaxReturn_FEIE

    Public Class CacheItem
        Inherits Common.DAL.Framework.CacheItem

#Region " Props "

        ''' <summary>
        ''' May be null; the value is passed unchanged to CreateParameter in SQLParameters.
        ''' </summary>
        Public Property TaxReturnID As Int32?

#End Region

#Region " Other code "

        Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim _Prms = New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
                _Prms.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, Me.TaxReturnID))
                Return _Prms
            End Get
        End Property

        ''' <summary>
        ''' Builds a new list on each call, so callers can add to it without touching any other
        ''' list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim _Prms = New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
                _Prms.AddRange(Me.SQLParameters)
                Return _Prms
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(TaxReturnID As Int32?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Builds a new entry and leaves this entry's MasterData as it is; a null WebUID means no
        ''' row filtering.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Int32?) As CacheItem
            Dim _Cache As New CacheItem(Me.TaxReturnID)
            _Cache.CacheItemID = Me.CacheItemID
            _Cache.CacheExpiryMins = Me.CacheExpiryMins
            _Cache.ExpiryDateTime = Me.ExpiryDateTime
            _Cache.ProcName = Me.ProcName
            _Cache.RootName = Me.RootName
            _Cache.RootDisplayName = Me.RootDisplayName
            _Cache.IsMaxRows = Me.IsMaxRows

            'get the list of allowed Clients
            Dim _AllowedClientIDs As System.Collections.Generic.List(Of Int32?) = New System.Collections.Generic.List(Of Int32?)
            If WebUID.HasValue Then
                ' The distinct CLIENTID values from the user's row-security data become the allow
                ' list.
                _AllowedClientIDs = GeneralHelpers.DistinctValues(Of Int32?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim _Filtered As System.Collections.Generic.IEnumerable(Of System.Data.DataRow)
                Try
                    ' Rows with a null CLIENTID are kept, and other rows are kept only if their
                    ' client is allowed. For example, with allowed {5, 8}, rows for clients 5, 8
                    ' or null remain and a row for client 9 is dropped.
                    _Filtered = (From row In Me.MasterData.AsEnumerable Where (If(WebUID.HasValue, If(row.Field(Of Int32?)(Fields.CLIENTID).HasValue, _AllowedClientIDs.Contains(row.Field(Of Int32?)(Fields.CLIENTID)), True), True)) Select row)
                Catch _Exp As Exception
                    Throw New System.Exception("Linq filtering exception for TaxReturn_FEIE", _Exp)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone
                ' instead, which copies the schema with no rows.
                If Not _Filtered Is Nothing AndAlso _Filtered.Count > 0 Then
                    _Cache.MasterData = _Filtered.CopyToDataTable
                Else
                    _Cache.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates the schema and every row.
                _Cache.MasterData = Me.MasterData.Copy
            End If

            Return _Cache
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Column names in MasterData; ApplyLinq filters on CLIENTID.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public FEIEYEAR As String = "FEIEYEAR"
        Public FEIEYNANSWERID As String = "FEIEYNANSWERID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public SPOUSEFEIEYEAR As String = "SPOUSEFEIEYEAR"
        Public SPOUSEFEIEYNANSWERID As String = "SPOUSEFEIEYNANSWERID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
        Public VERSIONNO As String = "VERSIONNO"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public ISPROFORMAFEIE As String = "ISPROFORMAFEIE"
        Public ISPROFORMASPOUSEFEIE As String = "ISPROFORMASPOUSEFEIE"

    End Module

End Namespace
