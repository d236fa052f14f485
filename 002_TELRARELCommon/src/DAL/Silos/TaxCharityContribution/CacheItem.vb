' Caches TaxCharityContribution rows keyed by an optional TaxCharityContributionID and hands out
' per-user views of them. SQLParameters turns the ID into the single input parameter, and
' LinqParameters repeats it. ApplyLinq builds a separate CacheItem whose MasterData is limited to
' the clients the row-security data allows for a WebUID, so the shared table itself is never
' handed back.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports System.Linq

Namespace DAL.Silos.TaxCharityContribution

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property TaxCharityContributionID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {CreateParameter("TaxCharityContributionID", SqlDbType.Int, ParameterDirection.Input, TaxCharityContributionID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal TaxCharityContributionID As Integer?)
            Me.TaxCharityContributionID = TaxCharityContributionID
        End Sub

        ''' <summary>
        ''' Copies the query metadata onto a new item, but QueryTimeout, MaxRows and Parameters are
        ''' not carried over. With no WebUID the result gets a full Copy of MasterData.
        ''' </summary>
        Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
            Dim newItem As New CacheItem(TaxCharityContributionID)
            newItem.CacheItemID = CacheItemID
            newItem.CacheExpiryMins = CacheExpiryMins
            newItem.ExpiryDateTime = ExpiryDateTime
            newItem.ProcName = ProcName
            newItem.RootName = RootName
            newItem.RootDisplayName = RootDisplayName
            newItem.IsMaxRows = IsMaxRows

            Dim clientIDs As New List(Of Integer?)
            If WebUID.HasValue Then
                ' The allowed client list is the CLIENTID column of the row-security data for this
                ' WebUID, passed through DistinctValues.
                clientIDs = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A row with a null CLIENTID always passes; otherwise its CLIENTID must be in
                    ' the allowed list. Example: with allowed IDs 3 and 7, rows with 7 or null
                    ' stay and a row with 5 is dropped.
                    rows = From row In MasterData.AsEnumerable()
                           Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                           Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxCharityContribution", ex)
                End Try
                If rows IsNot Nothing AndAlso rows.Count() > 0 Then
                    newItem.MasterData = rows.CopyToDataTable()
                Else
                    ' Clone gives an empty table with the same columns, so callers still see the
                    ' schema when no row passes.
                    newItem.MasterData = MasterData.Clone()
                End If
            Else
                newItem.MasterData = MasterData.Copy()
            End If
            Return newItem
        End Function

    End Class

End Namespace
