' Holds one Project_SimpleList request and, when used as a cache entry, its result table. Its four
' filter values serve as stored-procedure parameters through SQLParameters and as in-memory row
' filters in ApplyLinq. API.Get creates one item per request, fills MasterData on the entries it
' caches, and calls ApplyLinq on the chosen entry. ApplyLinq produces a separate item whose table
' holds only the rows matching the caller's filters and carries over the entry's id, expiry and
' truncation flag.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Enumerations

Namespace DAL.Silos.Project_SimpleList
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Linq Where properties "

    Public Property ProjectID As Integer?

    Public Property ClientID As Integer?

    ''' <summary>
    ''' False means no filter on this column; True keeps only rows where the column is true.
    ''' IsActive follows the same rule.
    ''' </summary>
    Public Property HasNoParentProject As Boolean

    Public Property IsActive As Boolean

#End Region


#Region " SQLParameters "

    ''' <summary>
    ''' Builds a fresh four-item list on each read; ProjectID or ClientID may be Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {DAL.Helpers.ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID),
            DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
            DAL.Helpers.ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
            DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
            }
        End Get
    End Property

#End Region

#Region " LinqParameters "

    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' the same SQLParameters list also included the outputs etc
            Dim toReturn As New List(Of SqlParameter)
            toReturn.AddRange(SQLParameters)
            Return toReturn
        End Get
    End Property

#End Region

#Region " New "

    Public Sub New()
        ' do nothing
    End Sub

    Public Sub New(ProjectID As Integer?, ClientID As Integer?, HasNoParentProject As Boolean, IsActive As Boolean)
        Me.ProjectID = ProjectID
        Me.ClientID = ClientID
        Me.HasNoParentProject = HasNoParentProject
        Me.IsActive = IsActive
    End Sub

#End Region

#Region " Apply Linq Where "

    ''' <summary>
    ''' Uses this entry's MasterData with the caller's filters. For example, on an entry loaded with
    ''' ClientID 5, calling it with ProjectID 12, ClientID 5 and IsActive True keeps rows where
    ''' PROJECTID is 12, CLIENTID is 5 and ISACTIVE is true.
    ''' </summary>
    Public Function ApplyLinq(ProjectID As Integer?, ClientID As Integer?, HasNoParentProject As Boolean, IsActive As Boolean) As CacheItem

        'Return a new Cache Item with the applied filters

        ' ----------------------------------------------------------------------------
        ' Copy current parameters to a new object and add new values

        Dim toReturn As New CacheItem(Me.ProjectID, Me.ClientID, Me.HasNoParentProject, Me.IsActive)

        toReturn.ProjectID = ProjectID
        toReturn.ClientID = ClientID
        toReturn.HasNoParentProject = HasNoParentProject
        toReturn.IsActive = IsActive

        ' Keeps the entry's id, so the result can still be matched to its cache entry through
        ' CacheExists.
        toReturn.CacheItemID = Me.CacheItemID
        toReturn.CacheExpiryMins = Me.CacheExpiryMins
        toReturn.ExpiryDateTime = Me.ExpiryDateTime
        toReturn.ProcName = Me.ProcName
        toReturn.RootName = Me.RootName
        toReturn.RootDisplayName = Me.RootDisplayName
        toReturn.IsMaxRows = Me.IsMaxRows

        ' ----------------------------------------------------------------------------
        ' Do the where

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim rows As IEnumerable(Of DataRow)

            Try


                ' The query is deferred until ToList below forces it inside the Try, so a DBNull
                ' in a Boolean column or a missing column is wrapped in the exception at 281. A
                ' null PROJECTID or CLIENTID compares as Nothing and drops the row.
                rows = From row In Me.MasterData
                       Where ((toReturn.ProjectID Is Nothing OrElse toReturn.ProjectID = row.Field(Of Integer?)(Fields.PROJECTID)) AndAlso (toReturn.ClientID Is Nothing OrElse toReturn.ClientID = row.Field(Of Integer?)(Fields.CLIENTID)) AndAlso (Not toReturn.HasNoParentProject OrElse (toReturn.HasNoParentProject AndAlso row.Field(Of Boolean)(Fields.HASNOPARENTPROJECT))) AndAlso (Not toReturn.IsActive OrElse (toReturn.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))))
                       Select row
                rows = rows.ToList()

            Catch ex As Exception

                Throw New Exception("Linq filtering exception for Project_SimpleList", ex)

            End Try

            ' CopyToDataTable throws on an empty sequence, so no matches yield Clone instead: the
            ' schema with no rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                toReturn.MasterData = rows.CopyToDataTable
            Else
                toReturn.MasterData = Me.MasterData.Clone
            End If

        Else

            ' Copy duplicates both schema and rows, so the result never shares the cached table.
            toReturn.MasterData = Me.MasterData.Copy

        End If

        ' ----------------------------------------------------------------------------

        Return toReturn

    End Function

#End Region

End Class
End Namespace
