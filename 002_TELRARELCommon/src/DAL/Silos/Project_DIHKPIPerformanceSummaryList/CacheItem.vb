' Holds the filter values for one run of the DIHK KPI performance summary list as a cache item,
' and builds the SQL parameters for that run. The properties are set either one by one or through
' the full constructor. Each read of SQLParameters makes a new list of input parameters in a fixed
' order. LinqParameters copies that list.
Namespace DAL.Silos.Project_DIHKPIPerformanceSummaryList

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property DateFrom As System.Nullable(Of DateTime)
    Public Property DateTo As System.Nullable(Of DateTime)
    Public Property OfficeID As System.Nullable(Of Integer)
    Public Property WorkflowTypeID As System.Nullable(Of Integer)
    Public Property ProjectComplexityID As System.Nullable(Of Integer)
    Public Property HasNoParentProject As Boolean
    Public Property OfficeID_ServiceLineID As System.Nullable(Of Integer)

    ''' <summary>
    ''' Each read creates new SqlParameter objects. A stored list and a list handed to a command
    ''' therefore never share instances, which matters because one SqlParameter can belong to only
    ''' one command's collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim p = New List(Of Microsoft.Data.SqlClient.SqlParameter)

        p.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
        p.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
        p.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID))
        p.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID))
        p.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
        ' HasNoParentProject is a plain Boolean, so this bit parameter always carries True or
        ' False. The other parameters can be passed empty.
        p.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject))
        p.Add(Common.DAL.Helpers.ParameterHelper.CreateParameter("OfficeID_ServiceLineID", SqlDbType.Int, ParameterDirection.Input, OfficeID_ServiceLineID))
        Return p
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate list. Because it reads SQLParameters, it also holds freshly created
    ''' parameter objects.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim p As List(Of Microsoft.Data.SqlClient.SqlParameter) = New List(Of Microsoft.Data.SqlClient.SqlParameter)
        p.AddRange(SQLParameters)
        Return p
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Me.New() runs the base constructor before any filter is assigned. The argument order here
    ''' must match the callers' positional calls.
    ''' </summary>
    Public Sub New(DateFrom As System.Nullable(Of DateTime), DateTo As System.Nullable(Of DateTime), OfficeID As System.Nullable(Of Integer), WorkflowTypeID As System.Nullable(Of Integer), ProjectComplexityID As System.Nullable(Of Integer), HasNoParentProject As Boolean, OfficeID_ServiceLineID As System.Nullable(Of Integer))
      Me.New()

      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
      Me.OfficeID = OfficeID
      Me.WorkflowTypeID = WorkflowTypeID
      Me.ProjectComplexityID = ProjectComplexityID
      Me.HasNoParentProject = HasNoParentProject
      Me.OfficeID_ServiceLineID = OfficeID_ServiceLineID
    End Sub

  End Class

End Namespace
