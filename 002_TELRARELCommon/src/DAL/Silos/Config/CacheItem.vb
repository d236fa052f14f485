' Holds the Config cache data and produces filtered copies of it. ApplyLinq builds a new cache
' item that carries this item's settings and the requested ConfigID. It then fills that item's
' MasterData with the rows of this item's MasterData whose CONFIGID field equals the ID, or with
' every row when the ID is Nothing. LinqParameters pairs the ConfigID parameter with whatever
' SQLParameters returns.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Config

    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Fields "

        ''' <summary>
        ''' Nothing means no filter, so ApplyLinq keeps every row.
        ''' </summary>
        Private _ConfigID As Integer?

#End Region

        ''' <summary>
        ''' Returns a new empty list on each read, so it adds nothing to LinqParameters beyond
        ''' ConfigID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim ret As New List(Of SqlParameter)
                Return ret
            End Get
        End Property

        Public Property ConfigID As Integer?
            Get
                Return _ConfigID
            End Get
            Set(ByVal value As Integer?)
                _ConfigID = value
            End Set
        End Property

        Public Sub New()
            ' default constructor
        End Sub

#Region " Public Functions "

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim ret As List(Of SqlParameter) = New List(Of SqlParameter)()

                ' ConfigID is passed even when it is Nothing, so the list always holds at least
                ' one parameter.
                ret.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.Input, ConfigID))

                ret.AddRange(SQLParameters)

                Return ret
            End Get
        End Property

        ''' <summary>
        ''' The argument, not this item's ConfigID, drives the filter, and this item's MasterData is
        ''' left unchanged.
        ''' </summary>
        Public Function ApplyLinq(ConfigID As Integer?) _
                As CacheItem

            ' Create a new instance of this cache item
            Dim ret As New CacheItem With {
                .ConfigID = ConfigID,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

            ' Perform the Linq query
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim result As IEnumerable(Of DataRow)
                Try
                    ' A Nothing argument matches every row. Otherwise a row is kept only when its
                    ' CONFIGID equals the argument: ConfigID 5 keeps rows with 5 and drops rows
                    ' with 7 or a null field.
                    result = From row In MasterData
                             Where (ret.ConfigID Is Nothing OrElse (ret.ConfigID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONFIGID) = ret.ConfigID))
                             Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Config", ex)
                End Try

                ' Copy the results into the new cache item
                If result IsNot Nothing AndAlso result.Count > 0 Then
                    ret.MasterData = result.CopyToDataTable
                Else
                    ' Clone copies the columns without rows, so an unmatched filter still yields a
                    ' table with the same schema.
                    ret.MasterData = MasterData.Clone
                End If
            Else
                ' Default to all the data
                ret.MasterData = MasterData.Copy
            End If

            ' The caller gets a separate item and table, and the source keeps all of its rows.
            Return ret

        End Function

#End Region

    End Class

End Namespace
