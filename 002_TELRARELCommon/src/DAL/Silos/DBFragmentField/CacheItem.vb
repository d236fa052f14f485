' Extends the framework CacheItem with the three DBFragmentField filter values, the matching proc
' parameters and a filtering step. API.Get stores one entry per query result. ApplyLinq then
' builds, for each request, a new item whose MasterData holds only the rows that match that
' request's filters.
Imports TELRAREL.Common.DAL.Helpers
#Region "Usings"

Imports System.ComponentModel
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

#End Region

Namespace DAL.Silos.DBFragmentField

    Public Class CacheItem

        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"

        Public Property FragmentFieldID As Int32?

        Public Property FragmentID As Int32?

        Public Property ScreenControlID As Int32?

#End Region

#Region "SQL parameters"

        ''' <summary>
        ''' Builds new parameter objects from the current filter values on each read; Nothing values
        ''' are passed to ParameterHelper as they are.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("FragmentFieldID", SqlDbType.Int, ParameterDirection.Input, Me.FragmentFieldID),
                    ParameterHelper.CreateParameter("FragmentID", SqlDbType.Int, ParameterDirection.Input, Me.FragmentID),
                    ParameterHelper.CreateParameter("ScreenControlID", SqlDbType.Int, ParameterDirection.Input, Me.ScreenControlID)
                }
            End Get
        End Property

#End Region

#Region "Linq"

        ''' <summary>
        ''' A separate list holding the same parameters as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim the_list As New List(Of SqlClient.SqlParameter)
                the_list.AddRange(Me.SQLParameters)
                Return the_list
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New()

        End Sub

        Public Sub New(ByVal FragmentFieldID As Int32?, ByVal FragmentID As Int32?, ByVal ScreenControlID As Int32?)

            Me.FragmentFieldID = FragmentFieldID
            Me.FragmentID = FragmentID
            Me.ScreenControlID = ScreenControlID

        End Sub

#End Region

#Region "Helper methods"

        Public Function ApplyLinq(ByVal FragmentFieldID As Int32?, ByVal FragmentID As Int32?, ByVal ScreenControlID As Int32?) As CacheItem

            ' The initializer overwrites the constructor arguments, so the result carries the
            ' requested filters while the cache metadata is copied from this entry.
            Dim item As New CacheItem(Me.FragmentFieldID, Me.FragmentID, Me.ScreenControlID) With {
                .FragmentFieldID = FragmentFieldID,
                .FragmentID = FragmentID,
                .ScreenControlID = ScreenControlID,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredData As IEnumerable(Of DataRow)
                Try
                    ' A Nothing filter lets every row through for that column. A row whose column
                    ' is DBNull reads as Nothing and fails a filter that is not Nothing. Example:
                    ' an entry cached for FragmentID 5, with rows for ScreenControlID 9 and 10,
                    ' filtered by ScreenControlID 9 keeps only the row for 9.
                    filteredData = From row In Me.MasterData
                        Where ((item.FragmentFieldID Is Nothing OrElse (row.Field(Of Int32?)(Fields.FRAGMENTFIELDID) = item.FragmentFieldID)) AndAlso (item.FragmentID Is Nothing OrElse row.Field(Of Int32?)(Fields.FRAGMENTID) = item.FragmentID) AndAlso (item.ScreenControlID Is Nothing OrElse row.Field(Of Int32?)(Fields.SCREENCONTROLID) = item.ScreenControlID))
                        Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for DBFragmentField", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
                ' gives an empty table with the same columns.
                If Not filteredData Is Nothing AndAlso filteredData.Count > 0 Then
                    item.MasterData = filteredData.CopyToDataTable()
                Else
                    item.MasterData = Me.MasterData.Clone()
                End If

            Else
                item.MasterData = Me.MasterData.Copy()
            End If

            Return item

        End Function

#End Region

    End Class

End Namespace
