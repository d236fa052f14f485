Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.CCHTaxReturnField

    ''' <summary>
    ''' One cached Get result. FragmentID Nothing means the rows cover all fragments.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem


        ''' <summary>
        ''' Fragment ID
        ''' </summary>
        ''' <returns></returns>
        Property FragmentID As Int32?

        ''' <summary>
        ''' New parameter objects on every read, so each command gets its own instances.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' return a filtered result set to cache
                Return New List(Of SqlParameter) From
                    {Helpers.ParameterHelper.CreateParameter("FragmentID", SqlDbType.Int, ParameterDirection.Input, FragmentID)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a list of parameters to pass to a proc
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim lst = New List(Of SqlParameter)
                lst.AddRange(Me.SQLParameters())
                Return lst
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal FragmentID As Int32?)
            Me.FragmentID = FragmentID
        End Sub

        ''' <summary>
        ''' Returns a filtered CacheItem with just the specified fragment result set
        ''' </summary>
        ''' <returns></returns>
        Public Function ApplyLinq(FragmentID As Int32?) As CacheItem

            ' Copies the metadata and sets the requested FragmentID. MasterData is always a new
            ' table, so callers can change the result without altering the cache.
            Dim newCacheItem = New CacheItem(Me.FragmentID) With
                {.FragmentID = FragmentID,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows}

            ' filter the data prior to returning
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim qry As IEnumerable(Of DataRow)
                Try
                    ' A Nothing FragmentID keeps every row. Otherwise only rows whose FRAGMENTID
                    ' equals it are kept. The query runs lazily, at qry.Count below.
                    qry = (From row In Me.MasterData
                           Where (newCacheItem.FragmentID Is Nothing OrElse row.Field(Of Int32?)(Fields.FRAGMENTID) = newCacheItem.FragmentID)
                           Select row)

                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for CCHTaxReturnField", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so no match returns a Clone: same
                ' columns, zero rows.
                If qry IsNot Nothing AndAlso qry.Count > 0 Then
                    newCacheItem.MasterData = qry.CopyToDataTable
                Else
                    newCacheItem.MasterData = Me.MasterData.Clone
                    ' no data but creates an empty master data dataset
                End If
            Else
                ' return a copy of the whole master data set
                newCacheItem.MasterData = Me.MasterData.Copy
            End If

            Return newCacheItem

        End Function

    End Class

End Namespace
