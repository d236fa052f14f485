' Holds the filter arguments for a cached tax authority lookup and derives narrower results from
' an already loaded MasterData table. SQLParameters turns the two filters into input parameters.
' ApplyLinq builds a new CacheItem that carries the base cache metadata plus a filtered copy of
' the rows, and it assigns no new table to the source item.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxAuthority

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem


#Region " Properties "
        Private _IsActive As Boolean

        Public Property IsActive() As Boolean
            Get
                Return _IsActive
            End Get
            Set(ByVal Value As Boolean)
                _IsActive = Value
            End Set
        End Property

        ''' <summary>
        ''' Nothing means no filter on tax authority; a value restricts rows to that ID.
        ''' </summary>
        Private _TaxAuthorityID As Integer?

        Public Property TaxAuthorityID() As Integer?
            Get
                Return _TaxAuthorityID
            End Get
            Set(ByVal Value As Integer?)
                _TaxAuthorityID = Value
            End Set
        End Property
#End Region


#Region " SQLParameters "
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive),
                    ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, Me.TaxAuthorityID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh list on each call with the same two parameters as SQLParameters, so its
        ''' count is two and the filtering branch in ApplyLinq runs.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim p As New List(Of SqlParameter)
                p.AddRange(SQLParameters)
                Return p
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(IsActive As Boolean, TaxAuthorityID As Integer?)
            MyBase.New()

            Me.IsActive = IsActive
            Me.TaxAuthorityID = TaxAuthorityID
        End Sub

        Public Function ApplyLinq(IsActive As Boolean, TaxAuthorityID As Integer?) As CacheItem
            ' The constructor values are overwritten on the next two lines, so only the arguments
            ' passed to ApplyLinq decide the filter.
            Dim newResult As New CacheItem(Me.IsActive, Me.TaxAuthorityID)
            newResult.IsActive = IsActive
            newResult.TaxAuthorityID = TaxAuthorityID

            ' The derived item gets the same ID, expiry settings, procedure and root names and
            ' row-limit flag as the source.
            newResult.CacheItemID = CacheItemID
            newResult.CacheExpiryMins = CacheExpiryMins
            newResult.ExpiryDateTime = ExpiryDateTime
            newResult.ProcName = ProcName
            newResult.RootName = RootName
            newResult.RootDisplayName = RootDisplayName
            newResult.IsMaxRows = IsMaxRows

            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
                Dim linqQry As IEnumerable(Of DataRow)

                Try
                    ' If IsActive is False, every row is kept; if True, only rows whose ISACTIVE
                    ' is true are kept. For example, IsActive True with TaxAuthorityID 5 keeps
                    ' active rows with ID 5, while False with Nothing keeps all rows.
                    linqQry = From row In MasterData
                              Where ((Not newResult.IsActive OrElse (newResult.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))) AndAlso
                                    (newResult.TaxAuthorityID Is Nothing OrElse (Not newResult.TaxAuthorityID Is Nothing AndAlso row.Field(Of Integer?)(Fields.TAXAUTHORITYID) = newResult.TaxAuthorityID))
                              Select row
                    ' ToList forces the query to run inside the Try. A failing row.Field cast is
                    ' then wrapped in the TaxAuthority exception instead of surfacing later.
                    linqQry = linqQry.ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxAuthority", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result becomes a Clone
                ' with the same columns and no rows.
                If Not linqQry Is Nothing AndAlso linqQry.Count > 0 Then
                    newResult.MasterData = linqQry.CopyToDataTable
                Else
                    newResult.MasterData = MasterData.Clone
                End If
            Else
                newResult.MasterData = MasterData.Copy
            End If

            Return newResult
        End Function
#End Region

    End Class

End Namespace
