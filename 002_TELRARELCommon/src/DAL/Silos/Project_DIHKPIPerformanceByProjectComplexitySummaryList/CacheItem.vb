' Holds one cached result set for the project-complexity KPI summary, together with the eight
' filter values that produced it. The filters feed SQLParameters, which turns them into stored
' procedure input parameters, and the constructor takes them in the same order. ApplyLinq derives
' a second item from a cached one. It keeps the query settings and inherited cache metadata,
' replaces the project complexity and report status filters, and fills MasterData with only the
' matching rows of this item's table, with no database call.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList

  Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Private Members "
    ''' <summary>
    ''' Nothing in a nullable field is passed through to SQLParameters as is. HasNoParentProject is
    ''' a plain Boolean, so it always holds a value and defaults to False.
    ''' </summary>
    Private _DateFrom As Date?
    Private _DateTo As Date?
    Private _OfficeID As Integer?
    Private _ProjectComplexityID As Integer?
    Private _WorkflowTypeID As Integer?
    Private _HasNoParentProject As Boolean
    Private _InHouseKPIReportStatusID As Integer?
    Private _OfficeID_ServiceLineID As Integer?

#End Region

#Region " Public Properties "

    Public Property DateFrom As Date?
      Get
        Return _DateFrom
      End Get
      Set
        _DateFrom = Value
      End Set
    End Property
    Public Property DateTo As Date?
      Get
        Return _DateTo
      End Get
      Set
        _DateTo = Value
      End Set
    End Property
    Public Property OfficeID As Integer?
      Get
        Return _OfficeID
      End Get
      Set
        _OfficeID = Value
      End Set
    End Property

    Public Property ProjectComplexityID As Integer?
      Get
        Return _ProjectComplexityID
      End Get
      Set
        _ProjectComplexityID = Value
      End Set
    End Property
    Public Property WorkflowTypeID As Integer?
      Get
        Return _WorkflowTypeID
      End Get
      Set
        _WorkflowTypeID = Value
      End Set
    End Property

    Public Property HasNoParentProject As Boolean
      Get
        Return _HasNoParentProject
      End Get
      Set
        _HasNoParentProject = Value
      End Set
    End Property
    Public Property InHouseKPIReportStatusID As Integer?
      Get
        Return _InHouseKPIReportStatusID
      End Get
      Set
        _InHouseKPIReportStatusID = Value
      End Set
    End Property

    Public Property OfficeID_ServiceLineID As Integer?
      Get
        Return _OfficeID_ServiceLineID
      End Get
      Set
        _OfficeID_ServiceLineID = Value
      End Set
    End Property

    ''' <summary>
    ''' Builds a new list on each read by calling CreateParameter again for all eight filters. The
    ''' parameter names are literal strings, so renaming a property does not rename its parameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New Generic.List(Of SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
          Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
          Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
          Helpers.ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID),
          Helpers.ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID),
          Helpers.ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
          Helpers.ParameterHelper.CreateParameter("InHouseKPIReportStatusID", SqlDbType.Int, ParameterDirection.Input, InHouseKPIReportStatusID),
          Helpers.ParameterHelper.CreateParameter("OfficeID_ServiceLineID", SqlDbType.Int, ParameterDirection.Input, OfficeID_ServiceLineID)
          }
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the parameters from one read of SQLParameters, so adding to
    ''' or removing from it leaves SQLParameters unaffected.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim tmp As New Generic.List(Of SqlParameter)
        tmp.AddRange(SQLParameters)
        Return tmp
      End Get
    End Property

#End Region
    ''' <summary>
    ''' Shadows hides any ApplyLinq of Framework.CacheItem, so this version runs only when called
    ''' through a variable typed as this CacheItem. A Nothing argument lifts that filter. For
    ''' example, ProjectComplexityID 3 with InHouseKPIReportStatusID Nothing keeps every row whose
    ''' PROJECTCOMPLEXITYID is 3, whatever its status.
    ''' </summary>
    Public Shadows Function ApplyLinq(ProjectComplexityID As Integer?, InHouseKPIReportStatusID As Integer?) As CacheItem

      ' The parameters hide the properties of the same name, so Me. is needed to copy this item's
      ' own values; the two filters are overwritten just below.
      Dim fll As New CacheItem(DateFrom, DateTo, OfficeID, Me.ProjectComplexityID, WorkflowTypeID, HasNoParentProject, Me.InHouseKPIReportStatusID, OfficeID_ServiceLineID)

      With fll
        .ProjectComplexityID = ProjectComplexityID
        .InHouseKPIReportStatusID = InHouseKPIReportStatusID

        ' Bookkeeping inherited from Framework.CacheItem is copied so the derived item reports the
        ' same identity, expiry, procedure and root names as its source.
        .CacheItemID = CacheItemID
        .CacheExpiryMins = CacheExpiryMins
        .ExpiryDateTime = ExpiryDateTime
        .ProcName = ProcName
        .RootName = RootName
        .RootDisplayName = RootDisplayName

        ' Carried over so anyone checking the derived item sees the same IsMaxRows flag as its
        ' source.
        .IsMaxRows = IsMaxRows
      End With

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try

          ' Each condition is True when its filter is Nothing; otherwise it compares the row's
          ' nullable column, read by the name held in Fields, with the filter.
          rows = From row In MasterData
                 Where (If(fll.ProjectComplexityID IsNot Nothing, If(Not fll.ProjectComplexityID Is Nothing, row.Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID) = fll.ProjectComplexityID, False), True)) AndAlso
                 (If(fll.InHouseKPIReportStatusID IsNot Nothing, If(Not fll.InHouseKPIReportStatusID Is Nothing, row.Field(Of Integer?)(Fields.INHOUSEKPIREPORTSTATUSID) = fll.InHouseKPIReportStatusID, False), True))
                 Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for Project_DIHKPIPerformanceByProjectComplexitySummaryList", ex)
        End Try

        ' CopyToDataTable throws on a sequence with no rows, so an empty match uses Clone instead,
        ' giving an empty table with the source's columns.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          fll.MasterData = rows.CopyToDataTable
        Else
          fll.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy duplicates schema and rows, so changes to the derived table do not reach this
        ' item's MasterData.
        fll.MasterData = Me.MasterData.Copy
      End If

      Return fll

    End Function


    ''' <summary>
    ''' Leaves every nullable filter Nothing and HasNoParentProject False.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Takes its arguments in the same order as the fields and SQLParameters; ApplyLinq relies on
    ''' this order when it builds its copy.
    ''' </summary>
    Sub New(DateFrom As Date?, DateTo As Date?, OfficeID As Integer?, ProjectComplexityID As Integer?, WorkflowTypeID As Integer?, HasNoParentProject As Boolean, InHouseKPIReportStatusID As Integer?, OfficeID_ServiceLineID As Integer?)
      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
      Me.OfficeID = OfficeID
      Me.ProjectComplexityID = ProjectComplexityID
      Me.WorkflowTypeID = WorkflowTypeID
      Me.HasNoParentProject = HasNoParentProject
      Me.InHouseKPIReportStatusID = InHouseKPIReportStatusID
      Me.OfficeID_ServiceLineID = OfficeID_ServiceLineID
    End Sub

  End Class
End Namespace
