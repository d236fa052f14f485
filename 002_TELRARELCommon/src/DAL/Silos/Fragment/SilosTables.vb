Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.Fragment
Public Class CacheExpiry
End Class
''' <summary>
''' Per-silo cache item that adds the FragmentID filter to the framework item.
''' </summary>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
    Public Property FragmentID As Integer?

    ''' <summary>
    ''' A fresh list is built on each read; the ID is passed as is, including Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim s As New List(Of SqlParameter) From {ParameterHelper.CreateParameter("FragmentID", SqlDbType.Int, ParameterDirection.Input, FragmentID)}
            Return s
        End Get
    End Property
    ''' <summary>
    ''' Holds the same single entry as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim s As New List(Of SqlParameter)
            s.AddRange(SQLParameters)
            Return s
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(FragmentID As Integer?)
        Me.FragmentID = FragmentID
    End Sub
    Public Function ApplyLinq(FragmentID As Integer?) As CacheItem
        ' Returns a new item, so callers never hold the cached instance or its table. The
        ' requested ID then replaces the cached one, so a result filtered from a no-ID item
        ' reports the requested ID.
        Dim c As New CacheItem(Me.FragmentID)
        c.FragmentID = FragmentID
        c.CacheItemID = CacheItemID
        c.CacheExpiryMins = CacheExpiryMins
        c.ExpiryDateTime = ExpiryDateTime
        c.ProcName = ProcName
        c.RootName = RootName
        c.RootDisplayName = RootDisplayName
        c.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim dr As IEnumerable(Of DataRow)
            'Seed the Where query with the cached items
            Try
                ' A Nothing ID lets every row through. Otherwise a row matches only when its
                ' column equals the ID, and rows with a null FRAGMENTID never match. Example: ID 7
                ' against a full cached table keeps only rows whose FRAGMENTID is 7.
                dr = From row In MasterData
                    Where
                        (If(Not c.FragmentID Is Nothing, row.Field(Of Integer?)(Fields.FRAGMENTID) = c.FragmentID, True))
                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Fragment", ex)
            End Try
            'if the linq logic returns records then create a new datatable from these rows otherwise create a DataTable with no rows using the original DataTable Clone method
            If dr IsNot Nothing AndAlso dr.Count > 0 Then
                c.MasterData = dr.CopyToDataTable
            Else
                c.MasterData = MasterData.Clone
            End If
        Else
            'create a copy of the data so that different Linq sorts are not applied multiple times to the cached data table by value
            c.MasterData = MasterData.Copy
        End If
        Return c
    End Function
End Class
''' <summary>
''' Column names as returned by usp_GetFragment; FRAGMENTID must match the procedure's column for
''' filtering to work.
''' </summary>
Public Module Fields
    Public FRAGMENTID As String = "FRAGMENTID"
    Public WORKSHEETNAME As String = "WORKSHEETNAME"
    Public FORMATTEDFRAGMENTTEXT As String = "FORMATTEDFRAGMENTTEXT"
End Module
End Namespace
Namespace DAL.Silos.FTCPaymentType
Public Class CacheExpiry
End Class
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
    Public Property FTCPaymentTypeID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim s As New List(Of SqlParameter) From {ParameterHelper.CreateParameter("FTCPaymentTypeID", SqlDbType.Int, ParameterDirection.Input, FTCPaymentTypeID)}
            Return s
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim s As New List(Of SqlParameter)
            s.AddRange(SQLParameters)
            Return s
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(FTCPaymentTypeID As Integer?)
        Me.FTCPaymentTypeID = FTCPaymentTypeID
    End Sub
    ''' <summary>
    ''' Same behaviour as the Fragment ApplyLinq: a new item carrying the requested ID, filtered on
    ''' FTCPAYMENTTYPEID.
    ''' </summary>
    Public Function ApplyLinq(FTCPaymentTypeID As Integer?) As CacheItem
        Dim c As New CacheItem(Me.FTCPaymentTypeID)
        c.FTCPaymentTypeID = FTCPaymentTypeID
        c.CacheItemID = CacheItemID
        c.CacheExpiryMins = CacheExpiryMins
        c.ExpiryDateTime = ExpiryDateTime
        c.ProcName = ProcName
        c.RootName = RootName
        c.RootDisplayName = RootDisplayName
        c.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim dr As IEnumerable(Of DataRow)
            'Seed the Where query with the cached items
            Try
                dr = From row In MasterData
                    Where
                        (If(Not c.FTCPaymentTypeID Is Nothing, row.Field(Of Integer?)(Fields.FTCPAYMENTTYPEID) = c.FTCPaymentTypeID, True))
                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for FTCPaymentType", ex)
            End Try
            'if the linq logic returns records then create a new datatable from these rows otherwise create a DataTable with no rows using the original DataTable Clone method
            If dr IsNot Nothing AndAlso dr.Count > 0 Then
                c.MasterData = dr.CopyToDataTable
            Else
                c.MasterData = MasterData.Clone
            End If
        Else
            'create a copy of the data so that different Linq sorts are not applied multiple times to the cached data table by value
            c.MasterData = MasterData.Copy
        End If
        Return c
    End Function
End Class
Public Module Fields
    Public FTCPAYMENTTYPEID As String = "FTCPAYMENTTYPEID"
    Public FTCPAYMENTTYPENAME As String = "FTCPAYMENTTYPENAME"
End Module
End Namespace
