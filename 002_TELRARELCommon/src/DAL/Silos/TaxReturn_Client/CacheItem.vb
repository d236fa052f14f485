' Holds one cached result set of tax return clients keyed by tax return ID, and makes per-user
' copies of it. SQLParameters turns the current TaxReturnID into a fresh input parameter on each
' read, and LinqParameters puts those parameters in a new list. ApplyLinq copies the cache
' metadata into a new item, then either copies every row or keeps only the rows whose client the
' given web user may see.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_Client
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property TaxReturnID As Int32?

        ''' <summary>
        ''' Built anew on each read, so a change to TaxReturnID shows up the next time this is read.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter(
                        "TaxReturnID",
                        SqlDbType.Int,
                        ParameterDirection.Input,
                        TaxReturnID
                        )
                }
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

        Public Sub New(TaxReturnID As Int32?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public Function ApplyLinq(WebUID As Int32?) As CacheItem
            Dim sourceData As CacheItem = Me

            Dim newData As New CacheItem(TaxReturnID:=sourceData.TaxReturnID)
            newData.CacheItemID = sourceData.CacheItemID
            newData.CacheExpiryMins = sourceData.CacheExpiryMins
            newData.ExpiryDateTime = sourceData.ExpiryDateTime
            newData.ProcName = sourceData.ProcName
            newData.RootName = sourceData.RootName
            newData.RootDisplayName = sourceData.RootDisplayName
            newData.IsMaxRows = sourceData.IsMaxRows

            ' Stays empty when no web user is given. Otherwise it holds the distinct CLIENTID
            ' values that the row-security lookup returns for that user.
            Dim linqViewableClientIDs As New List(Of Int32?)
            If WebUID.HasValue Then
                linqViewableClientIDs = GeneralHelpers.DistinctValues(Of Int32?)(RENNONOR.DataLayer.RowSecurity.Get(
                    Nothing,
                    WebUID,
                    False,
                    True).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If

            'Apply Linq
            If WebUID.HasValue Then
                Dim dtFiltered As IEnumerable(Of DataRow)
                Try
                    ' A row is kept when its CLIENTID is null or is one of the viewable IDs. For
                    ' example, with viewable IDs 4 and 9, a row for client 4 and a row with a null
                    ' client stay, while a row for client 7 is dropped.
                    dtFiltered = From row In sourceData.MasterData
                                 Where (Not WebUID.HasValue OrElse (Not row.Field(Of Int32?)(Fields.CLIENTID).HasValue OrElse linqViewableClientIDs.Contains(row.Field(Of Int32?)(Fields.CLIENTID))))
                                 Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_Client", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no row survives the filter,
                ' Clone is used instead; that gives the same columns with no rows.
                If dtFiltered IsNot Nothing AndAlso dtFiltered.Count > 0 Then
                    newData.MasterData = dtFiltered.CopyToDataTable
                Else
                    newData.MasterData = sourceData.MasterData.Clone
                End If
            Else
                ' Without a web user, every row is kept in a separate table, so the new item does
                ' not share its DataTable with the cache.
                newData.MasterData = sourceData.MasterData.Copy
            End If

            Return newData
        End Function

    End Class
End Namespace
