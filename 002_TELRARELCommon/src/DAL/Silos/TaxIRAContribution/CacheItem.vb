' Holds one cached TaxIRAContribution result keyed by a nullable contribution ID and produces
' per-user filtered copies of it. SQLParameters turns the key into the single stored-procedure
' input, and LinqParameters returns a fresh list holding just that parameter. ApplyLinq copies
' this item's descriptive fields onto a new CacheItem. It fills the new item's MasterData from
' this item's table, either restricted to the client IDs the web user may see or copied whole, so
' the cached table itself is left unaltered.
Imports System.Collections.Generic
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxIRAContribution
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Standard Properties"

    Private _TaxIRAContributionID As Integer?

    Public Property TaxIRAContributionID() As Integer?
        Get
            Return _TaxIRAContributionID
        End Get
        Set(value As Integer?)
            _TaxIRAContributionID = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read, so a change to TaxIRAContributionID shows up in the next list. A
    ''' Nothing key is handed to ParameterHelper unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From { _
               ParameterHelper.CreateParameter("TaxIRAContributionID", SqlDbType.Int, ParameterDirection.Input, TaxIRAContributionID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim lLinqParams As New List(Of SqlParameter)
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
    ''' Chains to the parameterless constructor first, so the base CacheItem is set up before the
    ''' key is stored.
    ''' </summary>
    Public Sub New(TaxIRAContributionID As Integer?)
        Me.New()
        Me.TaxIRAContributionID = TaxIRAContributionID
    End Sub

#End Region

    ''' <summary>
    ''' Returns through the implicit ApplyLinq variable. Only the seven fields copied below carry
    ''' over; QueryTimeout, MaxRows and Parameters are not copied.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem

        ApplyLinq = New CacheItem(TaxIRAContributionID)

        ApplyLinq.CacheItemID = Me.CacheItemID
        ApplyLinq.CacheExpiryMins = Me.CacheExpiryMins
        ApplyLinq.ExpiryDateTime = Me.ExpiryDateTime
        ApplyLinq.ProcName = Me.ProcName
        ApplyLinq.RootName = Me.RootName
        ApplyLinq.RootDisplayName = Me.RootDisplayName
        ApplyLinq.IsMaxRows = Me.IsMaxRows

        Dim clientIDs As List(Of Integer?) = New List(Of Integer?)

        'Client UID 
        If WebUID.HasValue Then
            'We are not caching clientuids for the access roles required to magage this user. Doing so 
            'could lead to a situation where a role change within the app may lead to the wrong clientuids 
            'being stored in cache.
            clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        ' Example: permitted IDs {5, 7} and rows with CLIENTID 5, 9 and null keep the 5 row and
        ' the null row. A row without a client is never excluded while a user is given.
        If WebUID.HasValue Then

            Dim queryResult As IEnumerable(Of DataRow)
            Try
                ' The query is lazy, so it first runs when Count is read below, outside this Try.
                queryResult = From row In Me.MasterData
                              Where _
                               If(WebUID.HasValue, _
                                  If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue, _
                                     clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
                              Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxIRAContribution", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence. When no rows match, Clone is used
            ' instead, giving an empty table with the same columns.
            If queryResult IsNot Nothing AndAlso queryResult.Count > 0 Then
                ApplyLinq.MasterData = queryResult.CopyToDataTable
            Else
                ApplyLinq.MasterData = Me.MasterData.Clone
            End If

        Else
            ' With no user, Copy gives the caller its own full table, rows included, so edits to
            ' it do not reach the cached MasterData.
            ApplyLinq.MasterData = Me.MasterData.Copy
        End If

        '-------------------------------------------------------------'
        '   Do not refresh LastActivityDateTime when applying linq    '
        '-------------------------------------------------------------'

    End Function

End Class
End Namespace
