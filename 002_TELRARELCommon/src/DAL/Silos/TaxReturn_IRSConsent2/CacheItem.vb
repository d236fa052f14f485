' Keeps one cached result set for the TaxReturn_IRSConsent2 stored procedure, keyed by
' TaxReturnID; API.Get fills and stores it, then returns the output of ApplyLinq. SQLParameters
' builds the single TaxReturnID input from the property's current value. ApplyLinq copies
' identity, expiry and procedure metadata into a new instance and gives it either a full copy of
' MasterData or only the rows the user's client list permits.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_IRSConsent2
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Property TaxReturnID As Integer?

    ''' <summary>
    ''' A new list and new parameter objects on every read, which lets API.Get attach them to a
    ''' fresh command each time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
             }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim paramList As New List(Of SqlParameter)
            paramList.AddRange(SQLParameters)
            Return paramList
        End Get
    End Property

    Sub New()
    End Sub

    Sub New(TaxReturnID As Integer?)
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Keeps rows whose CLIENTID is among the user's row-security clients, plus rows whose CLIENTID
    ''' is null; e.g. with clients {3, 8}, rows with 3 or null stay and a row with 4 is removed.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
        Dim clientIDList As New List(Of Integer?)
        Dim newItem As New CacheItem(TaxReturnID)

        With newItem
            .CacheItemID = CacheItemID
            .CacheExpiryMins = CacheExpiryMins
            .ExpiryDateTime = ExpiryDateTime
            .ProcName = ProcName
            .RootName = RootName
            .RootDisplayName = RootDisplayName
            .IsMaxRows = IsMaxRows

            If WebUID.HasValue Then
                clientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim dataRows As IEnumerable(Of DataRow)

                Try
                    dataRows = (From row In MasterData
                                Where If(WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue,
                                    clientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                                Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_IRSConsent2", ex)
                End Try

                ' An empty result cannot go through CopyToDataTable, which throws on no rows, so
                ' Clone supplies an empty table with the same columns.
                If Not dataRows Is Nothing AndAlso dataRows.Count > 0 Then
                    .MasterData = dataRows.CopyToDataTable
                Else
                    .MasterData = MasterData.Clone
                End If
            Else
                ' No WebUID means no filtering; Copy duplicates the schema and every row.
                .MasterData = MasterData.Copy
            End If
        End With

        Return newItem
    End Function

End Class
End Namespace
