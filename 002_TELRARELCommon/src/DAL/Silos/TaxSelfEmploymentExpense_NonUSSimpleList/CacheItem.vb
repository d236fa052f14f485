' Holds one cached stored-procedure result together with its key of TaxReturnID and
' TaxSelfEmploymentID, and inherits expiry and status members from DAL.Framework.CacheItem.
' API.Get builds the procedure parameters from the key through SQLParameters. After a cache hit or
' a fresh fetch, it calls ApplyLinq with the requested key. ApplyLinq returns a detached copy
' limited to that key and, when a WebUID is given, to clients the user is permissioned for.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region " Properties "

        Public Property TaxReturnID As Integer?
        Public Property TaxSelfEmploymentID As Integer?

        ''' <summary>
        ''' This is built anew on every read. Nothing IDs are passed on as they are, so the
        ''' procedure always receives both parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim Parameters As New List(Of SqlClient.SqlParameter) _
                    From {
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                    DAL.Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID)              }

                Return Parameters
            End Get

        End Property

        ''' <summary>
        ''' Copies the SQLParameters entries into a separate list, so it always holds the same two
        ''' parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim Parameters As New List(Of SqlClient.SqlParameter)
                Parameters.AddRange(SQLParameters)
                Return Parameters
            End Get
        End Property

#End Region ' Properties


#Region " Constructors "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets only the key. Data and settings are filled in later by API.Get or ApplyLinq.
        ''' </summary>
        Public Sub New(TaxReturnID As Integer?, TaxSelfEmploymentID As Integer?)
            Me.TaxReturnID = TaxReturnID
            Me.TaxSelfEmploymentID = TaxSelfEmploymentID
        End Sub

#End Region ' Constructors

        Public Function ApplyLinq(TaxReturnID As Integer?, TaxSelfEmploymentID As Integer?, WebUID As Integer?) As CacheItem

            '*****************
            ' call the central Linq processing function...
            '*****************

            Dim filteredItem As Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItem
            ' The With block overwrites the constructor's key with the requested IDs. The copy is
            ' therefore filtered by the caller's key, while expiry, names and IsMaxRows come from
            ' this cached item.
            filteredItem = New CacheItem(Me.TaxReturnID, Me.TaxSelfEmploymentID) With {
                .TaxReturnID = TaxReturnID,
                .TaxSelfEmploymentID = TaxSelfEmploymentID,
                .CacheItemID = Me.CacheItemID,
                    .CacheExpiryMins = Me.CacheExpiryMins,
                    .ExpiryDateTime = Me.ExpiryDateTime,
                    .ProcName = Me.ProcName,
                    .RootName = Me.RootName,
                    .RootDisplayName = Me.RootDisplayName,
                    .IsMaxRows = Me.IsMaxRows
            }

            Dim PermissionedClients As New List(Of Integer?)

            If WebUID.HasValue Then
                ' These are the distinct CLIENTID values returned by RowSecurity.Get for this
                ' user. Each row's client is checked against this list.
                PermissionedClients = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            '
            'assign masterdata - Automatically reduce to specific user permissioned clients (if applicable)
            'also applies any linq to the cache...
            'note, this MUST be done for all cached routines...
            '

            If WebUID.HasValue OrElse (Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0) Then

                Dim FilteredData As IEnumerable(Of DataRow)

                Try
                    FilteredData = Me.MasterData.AsEnumerable _
                                   .Where(Function(row)

                                              Dim matched As Boolean? = True

                                              ' A row with a NULL CLIENTID passes this check. Only
                                              ' a non-null client missing from PermissionedClients
                                              ' is dropped.
                                              If WebUID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID).HasValue AndAlso (Not PermissionedClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) Then
                                                  Return False
                                              End If

                                              If filteredItem.TaxReturnID IsNot Nothing Then
                                                  If filteredItem.TaxReturnID Is Nothing Then
                                                      Return False
                                                  Else
                                                      ' Under VB null rules, a row with a NULL TAXRETURNID
                                                      ' gives Nothing here, and GetValueOrDefault turns
                                                      ' that into False. Such rows are therefore excluded
                                                      ' whenever this key is set.
                                                      matched = (row.Field(Of Integer?)(Fields.TAXRETURNID) = filteredItem.TaxReturnID)
                                                  End If
                                              End If

                                              If filteredItem.TaxSelfEmploymentID IsNot Nothing Then
                                                  If filteredItem.TaxSelfEmploymentID Is Nothing Then
                                                      Return False
                                                  Else
                                                      ' On Boolean?, a prior False stays False, and
                                                      ' Nothing AndAlso True stays Nothing, which still
                                                      ' ends as False. For key (5, 7), row (5, 7) gives
                                                      ' True and row (5, 8) gives False.
                                                      matched = matched AndAlso (row.Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTID) = filteredItem.TaxSelfEmploymentID)
                                                  End If
                                              End If

                                              Return matched.GetValueOrDefault()

                                          End Function) _
                                                .Select(Function(row) row)

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxSelfEmploymentExpense_NonUSSimpleList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone
                ' supplies the same columns with no rows.
                If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
                    filteredItem.MasterData = FilteredData.CopyToDataTable
                Else
                    filteredItem.MasterData = Me.MasterData.Clone
                End If
            Else
                'faster to clone than assign (if clone based)...
                filteredItem.MasterData = Me.MasterData.Copy
            End If


            Return filteredItem

        End Function

    End Class
End Namespace
