Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectComplexityValue
    ''' <summary>
    ''' Cached result of the read procedure, tagged with the complexity type it was loaded for.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public Property ProjectComplexityTypeID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("ProjectComplexityTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityTypeID)}

            End Get
        End Property

        ''' <summary>
        ''' This always holds the one type parameter, so ApplyLinq always takes the filtering
        ''' branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim rvLinqParameters As New List(Of SqlClient.SqlParameter)
                rvLinqParameters.AddRange(SQLParameters)
                Return rvLinqParameters

            End Get
        End Property

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ProjectComplexityTypeID As Integer?)
            MyBase.New()
            Me.ProjectComplexityTypeID = ProjectComplexityTypeID
        End Sub

        Public Function ApplyLinq(ProjectComplexityTypeID As Integer?) As CacheItem
            Dim rvCacheItem As New CacheItem(Me.ProjectComplexityTypeID)

            'This is defined seperately from the creation of the new ProjectComplexityValue above because Serialisation does not deal
            'well with creating a property that has not been deseliaised from a cacheitem exported as a file
            rvCacheItem.ProjectComplexityTypeID = ProjectComplexityTypeID

            ' The cache ID and expiry are carried over so the returned copy reports the same cache
            ' state.
            rvCacheItem.CacheItemID = CacheItemID
            rvCacheItem.CacheExpiryMins = CacheExpiryMins
            rvCacheItem.ExpiryDateTime = ExpiryDateTime

            rvCacheItem.ProcName = ProcName
            rvCacheItem.RootName = RootName
            rvCacheItem.RootDisplayName = RootDisplayName
            rvCacheItem.IsMaxRows = IsMaxRows

            ' We have Parameters, attempt linq filtering otherwise use the original cache item
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim dv As IEnumerable(Of DataRow)
                Try
                    'Apply Linq Filtering here; Note error handling if this case consistently causes an exception for a query parameter set then remove it
                    dv = (From row In MasterData.AsEnumerable Where rvCacheItem.ProjectComplexityTypeID Is Nothing OrElse (rvCacheItem.ProjectComplexityTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PROJECTCOMPLEXITYTYPEID) = rvCacheItem.ProjectComplexityTypeID))
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ProjectComplexityValue", ex)
                End Try

                ' Copy a new Data Table if something exists
                If dv IsNot Nothing AndAlso dv.Count > 0 Then
                    rvCacheItem.MasterData = dv.CopyToDataTable
                Else
                    rvCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' No select paramters, just copy original dataset
                rvCacheItem.MasterData = MasterData.Copy
            End If
            Return rvCacheItem
        End Function

    End Class
End Namespace
