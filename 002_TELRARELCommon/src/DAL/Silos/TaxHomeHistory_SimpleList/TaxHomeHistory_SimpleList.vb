' Holds one cached set of tax home history rows, keyed by a nullable tax return ID, and narrows
' that set for a given web user. The cache item turns its key into SQL parameters. ApplyLinq
' returns a new item that carries the same cache metadata, with MasterData limited to clients that
' row security allows for that user.
#Region " Imports "

Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.Helpers.GeneralHelpers

#End Region

Namespace DAL.Silos.TaxHomeHistory_SimpleList

#Region " Fields "

    #Region " CacheItem "

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim result As New List(Of SqlParameter)

                ' Exactly one input parameter, TaxReturnID, is added whether or not the ID has a
                ' value.
                result.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

                Return result

            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim result As New List(Of SqlParameter)
                ' A new list is built on each call, so callers that add to it leave SQLParameters
                ' unchanged.
                result.AddRange(SQLParameters)
                Return result

            End Get
        End Property


        Public Sub New()
        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)

            Me.TaxReturnID = TaxReturnID

        End Sub

        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim result As New CacheItem(TaxReturnID)
            result.CacheItemID = CacheItemID
            result.CacheExpiryMins = CacheExpiryMins
            result.ExpiryDateTime = ExpiryDateTime
            result.ProcName = ProcName
            result.RootName = RootName
            result.RootDisplayName = RootDisplayName
            result.IsMaxRows = IsMaxRows

            Dim AllowedClients As List(Of Integer?) = New List(Of Integer?)
            If WebUID.HasValue Then
                ' The allowed client IDs come from row security for this user, with duplicates
                ' removed.
                AllowedClients = DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A row with no CLIENTID always passes; any other row passes only if its
                    ' client is allowed. For example, with allowed {5, 7}, clients 5, 7 and
                    ' Nothing are kept and 9 is dropped.
                    rows = (From row As DataRow In MasterData
                            Where If(WebUID.HasValue AndAlso Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing, AllowedClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True)
                            Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxHomeHistory_SimpleList", ex)
                End Try
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    result.MasterData = rows.CopyToDataTable()
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty clone keeps the
                    ' columns with no rows.
                    result.MasterData = MasterData.Clone()
                End If
            Else
                ' With no user, nothing is filtered, and Copy gives the result its own schema and
                ' rows.
                result.MasterData = MasterData.Copy()
            End If

            Return result

        End Function

    End Class

    #End Region

    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXHOMEHISTORYFULLNAME As String = "TAXHOMEHISTORYFULLNAME"
        Public TAXHOMEHISTORYID As String = "TAXHOMEHISTORYID"
        Public TAXRETURNID As String = "TAXRETURNID"

    End Module

#End Region

End Namespace
