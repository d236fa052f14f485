' Holds cached JobTitle rows together with an IsActive flag, supplies that flag as a SQL Bit
' parameter, and derives filtered copies through ApplyLinq. ApplyLinq builds a new item that
' carries over this item's cache metadata and gives it a new MasterData table, so changing the
' copy's table leaves this item's MasterData untouched.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.JobTitle

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region " Properties "

        Public Property IsActive As Boolean

        ''' <summary>
        ''' Built anew on each read, so every caller gets its own list holding one IsActive Bit
        ''' input parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get

                Dim parameterList As New List(Of SqlParameter)

                parameterList.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

                Return parameterList

            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get

                Dim parameterList As New List(Of SqlParameter)

                parameterList.AddRange(SQLParameters)

                Return parameterList

            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()

            ' required for deserialization

        End Sub

        Public Sub New(ByVal IsActive As Boolean)

            Me.IsActive = IsActive

        End Sub

#End Region

#Region " Methods "

#Region " Apply Linq "

        ''' <summary>
        ''' Returns a new item whose IsActive is the argument, not this item's value. For example,
        ''' ApplyLinq(True) on an item holding 10 rows, of which 3 have ISACTIVE set, yields a copy
        ''' with those 3 rows, while ApplyLinq(False) keeps all 10.
        ''' </summary>
        Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem

            Dim cacheItem As New CacheItem(Me.IsActive)

            cacheItem.IsActive = IsActive
            cacheItem.CacheItemID = Me.CacheItemID
            cacheItem.CacheExpiryMins = Me.CacheExpiryMins
            cacheItem.ExpiryDateTime = Me.ExpiryDateTime
            cacheItem.ProcName = Me.ProcName
            cacheItem.RootName = Me.RootName
            cacheItem.RootDisplayName = Me.RootDisplayName
            cacheItem.IsMaxRows = Me.IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim rows As IEnumerable(Of DataRow) = Nothing

                Try

                    ' With IsActive False, the first test passes for every row; with True, a row
                    ' passes only when its ISACTIVE column is True. Field(Of Boolean) throws on a
                    ' DBNull value, which surfaces as the wrapped exception below.
                    rows = (From row In MasterData
                         Where (Not cacheItem.IsActive OrElse (cacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                         Select row)
                    ' Runs the query here, so filtering errors are raised inside the Try and not
                    ' later when the rows are read.
                    rows = rows.ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for JobTitle", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result gets a
                ' schema-only Clone instead.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    cacheItem.MasterData = rows.CopyToDataTable
                Else
                    cacheItem.MasterData = MasterData.Clone
                End If

            Else
                cacheItem.MasterData = MasterData.Copy
            End If

            Return cacheItem

        End Function

#End Region

#End Region

    End Class

End Namespace
