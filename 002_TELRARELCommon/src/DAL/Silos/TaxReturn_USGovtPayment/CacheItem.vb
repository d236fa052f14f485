' Holds one cached result set for TaxReturn_USGovtPayment on top of the framework cache item,
' keyed by a nullable TaxReturnID. The key becomes a single stored procedure parameter. ApplyLinq
' produces a per-user view: it copies the cache metadata into a new item, then fills that item's
' MasterData with only the rows whose client the given web user may see.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USGovtPayment

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Properties"

        Public Property TaxReturnID As Integer?

#End Region

#Region "Overrides"

        ''' <summary>
        ''' A new list and new SqlParameter objects are built on each read, so every command gets
        ''' its own parameters; ADO.NET lets a parameter belong to only one parameter collection at
        ''' a time.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get

                Return New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }

            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get

                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters

            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()

            MyBase.New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)

            Me.New()

            Me.TaxReturnID = TaxReturnID

        End Sub

#End Region

#Region "Apply Linq"

        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            ' The copy keeps the cache ID, expiry and max-rows flag, so the caller sees the same
            ' metadata as the cached item.
            Dim ret As New CacheItem(Me.TaxReturnID) With {.CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

            Dim ClientIDList As New List(Of Integer?)
            If WebUID.HasValue Then
                ' Allowed client IDs for this user, taken as distinct CLIENTID values from the row
                ' security data.
                ClientIDList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then

                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A row with a null CLIENTID always passes; any other row passes only when its
                    ' client is in the allowed list.
                    rows = From row In MyBase.MasterData
                                Where If(
                                    WebUID.HasValue _
                                        AndAlso Not row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing,
                                    ClientIDList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                    True
                                )
                                Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_USGovtPayment", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so no matching rows yields a Clone:
                ' the same columns with zero rows.
                If Not rows Is Nothing AndAlso rows.Count > 0 Then
                    ret.MasterData = rows.CopyToDataTable
                Else
                    ret.MasterData = MyBase.MasterData.Clone
                End If

            Else

                ret.MasterData = MyBase.MasterData.Copy

            End If

            Return ret

        End Function

#End Region

    End Class

End Namespace
