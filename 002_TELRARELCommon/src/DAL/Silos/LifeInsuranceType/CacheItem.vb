' Holds one LifeInsuranceType request or cache entry: the base framework item plus the nullable ID
' that becomes the stored procedure's only parameter. ApplyLinq turns a cached entry into a
' caller's result. It copies the metadata into a new item and filters the DataTable in memory by
' the requested ID, which leaves the cached table untouched.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.LifeInsuranceType
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Properties "

        Public Property LifeInsuranceTypeID As Integer?

        ''' <summary>
        ''' SQL parameters with values. Values consumed by SQL calls to procs to set params.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' Each read builds a new list with a new parameter object that holds the current
                ' ID.
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("LifeInsuranceTypeID", SqlDbType.Int, ParameterDirection.Input, LifeInsuranceTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' SQL parameters with NO values. Values consumed by LINQ as fieldname/fieldvalue.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Contains only the single ID parameter from SQLParameters, so ApplyLinq takes its
                ' filtering branch.
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region "ctor"

        ''' <summary>
        ''' Leaves LifeInsuranceTypeID as Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

		''' <summary>
        ''' We will never cache a whole table, so is not optional.
        ''' </summary>
        ''' <param name="LifeInsuranceTypeID"></param>
        Public Sub New(LifeInsuranceTypeID As Integer?)
            Me.LifeInsuranceTypeID = LifeInsuranceTypeID
        End Sub

#End Region

        ''' <summary>
        ''' Copy us and filter our data - AVOID SQL trip.
        ''' </summary>
        Public Function ApplyLinq(LifeInsuranceTypeID As Integer?) As CacheItem

            Dim item As New CacheItem(Me.LifeInsuranceTypeID)

            ' The copy carries the requested ID, not the entry's. For example, a whole-table entry
            ' (ID Nothing) asked for ID 7 yields an item with ID 7.
            item.LifeInsuranceTypeID = LifeInsuranceTypeID

            ' MaxRows, QueryTimeout and Parameters are not carried over to the copy.
            With item
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
            End With

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim Rows As IEnumerable(Of DataRow)

                Try
                    ' With no requested ID, every row is kept; otherwise only rows whose
                    ' LIFEINSURANCETYPEID equals it are kept. Where is deferred, so the rows are
                    ' read later at Rows.Count and CopyToDataTable, outside this Try.
                    Rows = Me.MasterData.AsEnumerable.Where(Function(row) Not item.LifeInsuranceTypeID.HasValue OrElse (item.LifeInsuranceTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.LIFEINSURANCETYPEID) = item.LifeInsuranceTypeID)).Select(Function(row) row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for LifeInsuranceType", ex)
                End Try

                If Rows IsNot Nothing AndAlso Rows.Count > 0 Then
                    item.MasterData = Rows.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so when nothing matches the
                    ' result is an empty table with the same columns.
                    item.MasterData = Me.MasterData.Clone
                End If

            Else
                'Simply copy
                item.MasterData = Me.MasterData.Copy
            End If

            Return item
        End Function

    End Class
End Namespace
