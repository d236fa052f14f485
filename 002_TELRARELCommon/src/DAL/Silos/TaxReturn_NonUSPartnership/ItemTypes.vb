' Keeps the result table of a per-tax-return read together with the column names used to read its
' rows. A cache item holds TaxReturnID as its one stored-procedure parameter. ApplyLinq builds a
' per-user copy whose rows are limited to the clients that the web user's row-security entries
' allow, and it leaves the cached original untouched.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSPartnership

Public Class CacheItem
    Inherits Framework.CacheItem
    ''' <summary>
    ''' This is the only query value this type carries, and it is passed as the TaxReturnID input
    ''' even when it is Nothing.
    ''' </summary>
    Property TaxReturnID As Integer?

    ''' <summary>
    ''' A new list, with a new SqlParameter, is built on every read, so a caller can add it to a
    ''' command without touching later reads.
    ''' </summary>
    ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim res As New List(Of SqlClient.SqlParameter)
            res.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            Return res
        End Get
    End Property

    ''' <summary>
    ''' This holds the same parameters as SQLParameters, copied into a separate list.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim res As New List(Of SqlClient.SqlParameter)
            res.AddRange(SQLParameters)
            Return res
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' The result is a new CacheItem that carries this item's cache metadata. Only its MasterData
    ''' is filtered for the user, so one cached item can serve many users unchanged.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim res As New CacheItem(TaxReturnID) With {.CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}
        Dim clientIDs As New List(Of Integer?)
        If WebUID IsNot Nothing Then
            ' These are the distinct CLIENTID values from the user's row-security rows. With no
            ' WebUID the list stays empty and is never read.
            clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        If WebUID IsNot Nothing Then
            Dim localMasterData As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID are kept for every user, and other rows are kept only
                ' when their ID is in the list. For example, with clientIDs {5, 7}, rows with 5, 7
                ' or null remain and a row with 9 is dropped.
                localMasterData = From row In MasterData.AsEnumerable()
                                  Where If(WebUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                  Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_NonUSPartnership", ex)
            End Try

            ' CopyToDataTable cannot build a table from an empty sequence, so an empty clone keeps
            ' the schema when no row passes the filter.
            If localMasterData IsNot Nothing AndAlso localMasterData.Count > 0 Then
                res.MasterData = localMasterData.CopyToDataTable()
            Else
                res.MasterData = MasterData.Clone
            End If
        Else
            ' With no WebUID, every row is copied unfiltered.
            res.MasterData = MasterData.Copy
        End If

        Return res
    End Function
End Class

''' <summary>
''' These are the column names of the result table, read through DataRow.Field.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public NONUSPARTNERSHIPNOTES As String = "NONUSPARTNERSHIPNOTES"
    Public NONUSPARTNERSHIPYNANSWERID As String = "NONUSPARTNERSHIPYNANSWERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module

End Namespace
