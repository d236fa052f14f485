Imports TELRAREL.Common.DAL.Silos

Namespace DAL
Partial Public Class AppDBService
	''' <summary>
	''' Every accessor here follows one pattern: a private backing field, a Boolean flag, a
	''' read-only _IsInstantiated property and a getter that builds the API object on first read.
	''' After that first read the getter returns the same instance. Nothing in this class sets a
	''' backing field back to Nothing or clears a flag, so an accessor, once built, is kept for the
	''' life of this AppDBService instance.
	''' </summary>
	' Private _project_PipelinePerformanceSummaryList As TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceSummaryList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The first read constructs the accessor with the application credentials. Every later read
	''' returns that same object.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceSummaryList() As TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceSummaryList.API
		Get
			' This null test is the only guard. Whatever instance is stored here is the one every
			' later caller receives.
			If _project_PipelinePerformanceSummaryList Is Nothing Then
				' DBConnection.AppDbCredentials is read only here, on first access. Later reads of
				' this property reuse the object built then and do not consult the credentials
				' again.
				_project_PipelinePerformanceSummaryList = New TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceSummaryList.API(DBConnection.AppDbCredentials)
			End If
			' The flag is set after construction. If the constructor throws, the flag stays False
			' and the field stays Nothing, so the next read tries again. Setting it on every read
			' changes nothing, since it only ever moves from False to True.
			_project_PipelinePerformanceSummaryList_IsInstantiated = True
			Return _project_PipelinePerformanceSummaryList
		End Get
	End Property

	' Private _project_RelatedList As TELRAREL.Common.DAL.Silos.Project_RelatedList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Reading this flag never builds the accessor, so callers can ask whether it was used without
	''' causing construction.
	''' </summary>
	Public ReadOnly Property Project_RelatedList_IsInstantiated() As Boolean
		Get
			Return _project_RelatedList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on first read from DBConnection.AppDbCredentials and reused
	''' afterwards.
	''' </summary>
	Public ReadOnly Property Project_RelatedList() As TELRAREL.Common.DAL.Silos.Project_RelatedList.API
		Get
			If _project_RelatedList Is Nothing Then
				_project_RelatedList = New TELRAREL.Common.DAL.Silos.Project_RelatedList.API(DBConnection.AppDbCredentials)
			End If
			' This marks the accessor as used only once construction above has succeeded.
			_project_RelatedList_IsInstantiated = True
			Return _project_RelatedList
		End Get
	End Property

	' Private _project_SimpleList As TELRAREL.Common.DAL.Silos.Project_SimpleList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True once Project_SimpleList has been read, and it stays True.
	''' </summary>
	Public ReadOnly Property Project_SimpleList_IsInstantiated() As Boolean
		Get
			Return _project_SimpleList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is created lazily. Reading this property is what creates it and flips the flag.
	''' </summary>
	Public ReadOnly Property Project_SimpleList() As TELRAREL.Common.DAL.Silos.Project_SimpleList.API
		Get
			If _project_SimpleList Is Nothing Then
				_project_SimpleList = New TELRAREL.Common.DAL.Silos.Project_SimpleList.API(DBConnection.AppDbCredentials)
			End If
			_project_SimpleList_IsInstantiated = True
			Return _project_SimpleList
		End Get
	End Property

	' Private _projectAction As TELRAREL.Common.DAL.Silos.ProjectAction.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Querying this flag has no side effect. Only reading ProjectAction sets it.
	''' </summary>
	Public ReadOnly Property ProjectAction_IsInstantiated() As Boolean
		Get
			Return _projectAction_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One instance per AppDBService is created on first read and returned on every read after
	''' that.
	''' </summary>
	Public ReadOnly Property ProjectAction() As TELRAREL.Common.DAL.Silos.ProjectAction.API
		Get
			If _projectAction Is Nothing Then
				_projectAction = New TELRAREL.Common.DAL.Silos.ProjectAction.API(DBConnection.AppDbCredentials)
			End If
			_projectAction_IsInstantiated = True
			Return _projectAction
		End Get
	End Property

	' Private _projectAction_List As TELRAREL.Common.DAL.Silos.ProjectAction_List.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This turns True on the first read of ProjectAction_List and never returns to False.
	''' </summary>
	Public ReadOnly Property ProjectAction_List_IsInstantiated() As Boolean
		Get
			Return _projectAction_List_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' A failed construction leaves the field Nothing, so the next read retries.
	''' </summary>
	Public ReadOnly Property ProjectAction_List() As TELRAREL.Common.DAL.Silos.ProjectAction_List.API
		Get
			If _projectAction_List Is Nothing Then
				_projectAction_List = New TELRAREL.Common.DAL.Silos.ProjectAction_List.API(DBConnection.AppDbCredentials)
			End If
			_projectAction_List_IsInstantiated = True
			Return _projectAction_List
		End Get
	End Property

	' Private _projectComplexity As TELRAREL.Common.DAL.Silos.ProjectComplexity.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This reports use without creating the accessor.
	''' </summary>
	Public ReadOnly Property ProjectComplexity_IsInstantiated() As Boolean
		Get
			Return _projectComplexity_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The credentials are taken when this is first read, not when AppDBService is constructed.
	''' </summary>
	Public ReadOnly Property ProjectComplexity() As TELRAREL.Common.DAL.Silos.ProjectComplexity.API
		Get
			If _projectComplexity Is Nothing Then
				_projectComplexity = New TELRAREL.Common.DAL.Silos.ProjectComplexity.API(DBConnection.AppDbCredentials)
			End If
			_projectComplexity_IsInstantiated = True
			Return _projectComplexity
		End Get
	End Property

	' Private _projectComplexityType As TELRAREL.Common.DAL.Silos.ProjectComplexityType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True the first time ProjectComplexityType is read.
	''' </summary>
	Public ReadOnly Property ProjectComplexityType_IsInstantiated() As Boolean
		Get
			Return _projectComplexityType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on first read and cached in the backing field from then on.
	''' </summary>
	Public ReadOnly Property ProjectComplexityType() As TELRAREL.Common.DAL.Silos.ProjectComplexityType.API
		Get
			If _projectComplexityType Is Nothing Then
				_projectComplexityType = New TELRAREL.Common.DAL.Silos.ProjectComplexityType.API(DBConnection.AppDbCredentials)
			End If
			_projectComplexityType_IsInstantiated = True
			Return _projectComplexityType
		End Get
	End Property

	' Private _projectComplexityValue As TELRAREL.Common.DAL.Silos.ProjectComplexityValue.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This checks use without triggering construction.
	''' </summary>
	Public ReadOnly Property ProjectComplexityValue_IsInstantiated() As Boolean
		Get
			Return _projectComplexityValue_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is created on demand. Later reads skip the constructor.
	''' </summary>
	Public ReadOnly Property ProjectComplexityValue() As TELRAREL.Common.DAL.Silos.ProjectComplexityValue.API
		Get
			If _projectComplexityValue Is Nothing Then
				_projectComplexityValue = New TELRAREL.Common.DAL.Silos.ProjectComplexityValue.API(DBConnection.AppDbCredentials)
			End If
			_projectComplexityValue_IsInstantiated = True
			Return _projectComplexityValue
		End Get
	End Property

	' Private _projectEfficiency As TELRAREL.Common.DAL.Silos.ProjectEfficiency.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Only a read of ProjectEfficiency sets this. Checking it is side-effect free.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_IsInstantiated() As Boolean
		Get
			Return _projectEfficiency_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One shared instance is built on first read with DBConnection.AppDbCredentials.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency() As TELRAREL.Common.DAL.Silos.ProjectEfficiency.API
		Get
			If _projectEfficiency Is Nothing Then
				_projectEfficiency = New TELRAREL.Common.DAL.Silos.ProjectEfficiency.API(DBConnection.AppDbCredentials)
			End If
			_projectEfficiency_IsInstantiated = True
			Return _projectEfficiency
		End Get
	End Property

	' Private _projectEfficiency_ByClientList As TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByClientList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until ProjectEfficiency_ByClientList is read.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_ByClientList_IsInstantiated() As Boolean
		Get
			Return _projectEfficiency_ByClientList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built once on first read and reused after that.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_ByClientList() As TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByClientList.API
		Get
			If _projectEfficiency_ByClientList Is Nothing Then
				_projectEfficiency_ByClientList = New TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByClientList.API(DBConnection.AppDbCredentials)
			End If
			_projectEfficiency_ByClientList_IsInstantiated = True
			Return _projectEfficiency_ByClientList
		End Get
	End Property

	' Private _projectEfficiency_ByProjectList As TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByProjectList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Reading this flag never creates the accessor.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_ByProjectList_IsInstantiated() As Boolean
		Get
			Return _projectEfficiency_ByProjectList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily created. A constructor exception leaves the field empty for a retry.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_ByProjectList() As TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByProjectList.API
		Get
			If _projectEfficiency_ByProjectList Is Nothing Then
				_projectEfficiency_ByProjectList = New TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByProjectList.API(DBConnection.AppDbCredentials)
			End If
			_projectEfficiency_ByProjectList_IsInstantiated = True
			Return _projectEfficiency_ByProjectList
		End Get
	End Property

	' Private _projectEfficiency_ByTeamMemberList As TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByTeamMemberList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after the first read of ProjectEfficiency_ByTeamMemberList.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_ByTeamMemberList_IsInstantiated() As Boolean
		Get
			Return _projectEfficiency_ByTeamMemberList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The same instance is returned on every read after the first.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_ByTeamMemberList() As TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByTeamMemberList.API
		Get
			If _projectEfficiency_ByTeamMemberList Is Nothing Then
				_projectEfficiency_ByTeamMemberList = New TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByTeamMemberList.API(DBConnection.AppDbCredentials)
			End If
			_projectEfficiency_ByTeamMemberList_IsInstantiated = True
			Return _projectEfficiency_ByTeamMemberList
		End Get
	End Property

	' Private _projectEfficiency_List As TELRAREL.Common.DAL.Silos.ProjectEfficiency_List.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This reports use only. It does not construct anything.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_List_IsInstantiated() As Boolean
		Get
			Return _projectEfficiency_List_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' Credentials are bound at first read. The cached instance is reused thereafter.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_List() As TELRAREL.Common.DAL.Silos.ProjectEfficiency_List.API
		Get
			If _projectEfficiency_List Is Nothing Then
				_projectEfficiency_List = New TELRAREL.Common.DAL.Silos.ProjectEfficiency_List.API(DBConnection.AppDbCredentials)
			End If
			_projectEfficiency_List_IsInstantiated = True
			Return _projectEfficiency_List
		End Get
	End Property

	' Private _projectEfficiency_Refresh As TELRAREL.Common.DAL.Silos.ProjectEfficiency_Refresh.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True once ProjectEfficiency_Refresh is read, and it is never cleared.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_Refresh_IsInstantiated() As Boolean
		Get
			Return _projectEfficiency_Refresh_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is constructed on first read only. Later reads return the stored object.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_Refresh() As TELRAREL.Common.DAL.Silos.ProjectEfficiency_Refresh.API
		Get
			If _projectEfficiency_Refresh Is Nothing Then
				_projectEfficiency_Refresh = New TELRAREL.Common.DAL.Silos.ProjectEfficiency_Refresh.API(DBConnection.AppDbCredentials)
			End If
			_projectEfficiency_Refresh_IsInstantiated = True
			Return _projectEfficiency_Refresh
		End Get
	End Property

	' Private _projectEfficiency_TeamMemberPerformanceList As TELRAREL.Common.DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Checking this flag leaves ProjectEfficiency_TeamMemberPerformanceList unbuilt.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_TeamMemberPerformanceList_IsInstantiated() As Boolean
		Get
			Return _projectEfficiency_TeamMemberPerformanceList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is built lazily, once per AppDBService instance.
	''' </summary>
	Public ReadOnly Property ProjectEfficiency_TeamMemberPerformanceList() As TELRAREL.Common.DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList.API
		Get
			If _projectEfficiency_TeamMemberPerformanceList Is Nothing Then
				_projectEfficiency_TeamMemberPerformanceList = New TELRAREL.Common.DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList.API(DBConnection.AppDbCredentials)
			End If
			_projectEfficiency_TeamMemberPerformanceList_IsInstantiated = True
			Return _projectEfficiency_TeamMemberPerformanceList
		End Get
	End Property

	' Private _projectPrice As TELRAREL.Common.DAL.Silos.ProjectPrice.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This flips to True only after ProjectPrice has been read.
	''' </summary>
	Public ReadOnly Property ProjectPrice_IsInstantiated() As Boolean
		Get
			Return _projectPrice_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The first read creates the accessor. Every later read gets that same object.
	''' </summary>
	Public ReadOnly Property ProjectPrice() As TELRAREL.Common.DAL.Silos.ProjectPrice.API
		Get
			If _projectPrice Is Nothing Then
				_projectPrice = New TELRAREL.Common.DAL.Silos.ProjectPrice.API(DBConnection.AppDbCredentials)
			End If
			_projectPrice_IsInstantiated = True
			Return _projectPrice
		End Get
	End Property

	' Private _projectPrice_Insert As TELRAREL.Common.DAL.Silos.ProjectPrice_Insert.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This reports use without constructing ProjectPrice_Insert.
	''' </summary>
	Public ReadOnly Property ProjectPrice_Insert_IsInstantiated() As Boolean
		Get
			Return _projectPrice_Insert_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One instance is kept here and shared by all callers of this AppDBService.
	''' </summary>
	Public ReadOnly Property ProjectPrice_Insert() As TELRAREL.Common.DAL.Silos.ProjectPrice_Insert.API
		Get
			If _projectPrice_Insert Is Nothing Then
				_projectPrice_Insert = New TELRAREL.Common.DAL.Silos.ProjectPrice_Insert.API(DBConnection.AppDbCredentials)
			End If
			_projectPrice_Insert_IsInstantiated = True
			Return _projectPrice_Insert
		End Get
	End Property

	' Private _projectQuality As TELRAREL.Common.DAL.Silos.ProjectQuality.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until ProjectQuality is read, then remains True.
	''' </summary>
	Public ReadOnly Property ProjectQuality_IsInstantiated() As Boolean
		Get
			Return _projectQuality_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on first read with DBConnection.AppDbCredentials and then cached.
	''' </summary>
	Public ReadOnly Property ProjectQuality() As TELRAREL.Common.DAL.Silos.ProjectQuality.API
		Get
			If _projectQuality Is Nothing Then
				_projectQuality = New TELRAREL.Common.DAL.Silos.ProjectQuality.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_IsInstantiated = True
			Return _projectQuality
		End Get
	End Property

	' Private _projectQuality_ByAssessorList As TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is side-effect free. It does not create the accessor.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ByAssessorList_IsInstantiated() As Boolean
		Get
			Return _projectQuality_ByAssessorList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily constructed. A failure during construction is retried on the next read.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ByAssessorList() As TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.API
		Get
			If _projectQuality_ByAssessorList Is Nothing Then
				_projectQuality_ByAssessorList = New TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_ByAssessorList_IsInstantiated = True
			Return _projectQuality_ByAssessorList
		End Get
	End Property

	' Private _projectQuality_ByTeamMemberList As TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after the first read of ProjectQuality_ByTeamMemberList.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ByTeamMemberList_IsInstantiated() As Boolean
		Get
			Return _projectQuality_ByTeamMemberList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The cached instance is returned after the first read.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ByTeamMemberList() As TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberList.API
		Get
			If _projectQuality_ByTeamMemberList Is Nothing Then
				_projectQuality_ByTeamMemberList = New TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberList.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_ByTeamMemberList_IsInstantiated = True
			Return _projectQuality_ByTeamMemberList
		End Get
	End Property

	' Private _projectQuality_ByTeamMemberRoleList As TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Reading this flag does not build ProjectQuality_ByTeamMemberRoleList.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ByTeamMemberRoleList_IsInstantiated() As Boolean
		Get
			Return _projectQuality_ByTeamMemberRoleList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is created once on first read and reused from then on.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ByTeamMemberRoleList() As TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.API
		Get
			If _projectQuality_ByTeamMemberRoleList Is Nothing Then
				_projectQuality_ByTeamMemberRoleList = New TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_ByTeamMemberRoleList_IsInstantiated = True
			Return _projectQuality_ByTeamMemberRoleList
		End Get
	End Property

	' Private _projectQuality_Count As TELRAREL.Common.DAL.Silos.ProjectQuality_Count.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True once ProjectQuality_Count has been read.
	''' </summary>
	Public ReadOnly Property ProjectQuality_Count_IsInstantiated() As Boolean
		Get
			Return _projectQuality_Count_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' Credentials are read at first access only.
	''' </summary>
	Public ReadOnly Property ProjectQuality_Count() As TELRAREL.Common.DAL.Silos.ProjectQuality_Count.API
		Get
			If _projectQuality_Count Is Nothing Then
				_projectQuality_Count = New TELRAREL.Common.DAL.Silos.ProjectQuality_Count.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_Count_IsInstantiated = True
			Return _projectQuality_Count
		End Get
	End Property

	' Private _projectQuality_List As TELRAREL.Common.DAL.Silos.ProjectQuality_List.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This checks use without causing construction.
	''' </summary>
	Public ReadOnly Property ProjectQuality_List_IsInstantiated() As Boolean
		Get
			Return _projectQuality_List_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on demand. The stored instance serves every later read.
	''' </summary>
	Public ReadOnly Property ProjectQuality_List() As TELRAREL.Common.DAL.Silos.ProjectQuality_List.API
		Get
			If _projectQuality_List Is Nothing Then
				_projectQuality_List = New TELRAREL.Common.DAL.Silos.ProjectQuality_List.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_List_IsInstantiated = True
			Return _projectQuality_List
		End Get
	End Property

	' Private _projectQuality_NotRequired As TELRAREL.Common.DAL.Silos.ProjectQuality_NotRequired.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after ProjectQuality_NotRequired is first read. It never resets.
	''' </summary>
	Public ReadOnly Property ProjectQuality_NotRequired_IsInstantiated() As Boolean
		Get
			Return _projectQuality_NotRequired_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is constructed lazily and kept for the life of this AppDBService.
	''' </summary>
	Public ReadOnly Property ProjectQuality_NotRequired() As TELRAREL.Common.DAL.Silos.ProjectQuality_NotRequired.API
		Get
			If _projectQuality_NotRequired Is Nothing Then
				_projectQuality_NotRequired = New TELRAREL.Common.DAL.Silos.ProjectQuality_NotRequired.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_NotRequired_IsInstantiated = True
			Return _projectQuality_NotRequired
		End Get
	End Property

	' Private _projectQuality_Refresh As TELRAREL.Common.DAL.Silos.ProjectQuality_Refresh.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Querying this flag leaves ProjectQuality_Refresh unbuilt.
	''' </summary>
	Public ReadOnly Property ProjectQuality_Refresh_IsInstantiated() As Boolean
		Get
			Return _projectQuality_Refresh_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The first read builds the accessor, and later reads reuse it.
	''' </summary>
	Public ReadOnly Property ProjectQuality_Refresh() As TELRAREL.Common.DAL.Silos.ProjectQuality_Refresh.API
		Get
			If _projectQuality_Refresh Is Nothing Then
				_projectQuality_Refresh = New TELRAREL.Common.DAL.Silos.ProjectQuality_Refresh.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_Refresh_IsInstantiated = True
			Return _projectQuality_Refresh
		End Get
	End Property

	' Private _projectQuality_ReportList As TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until ProjectQuality_ReportList is read.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ReportList_IsInstantiated() As Boolean
		Get
			Return _projectQuality_ReportList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One instance is created on first read with DBConnection.AppDbCredentials.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ReportList() As TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.API
		Get
			If _projectQuality_ReportList Is Nothing Then
				_projectQuality_ReportList = New TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_ReportList_IsInstantiated = True
			Return _projectQuality_ReportList
		End Get
	End Property

	' Private _projectQuality_ToDoList As TELRAREL.Common.DAL.Silos.ProjectQuality_ToDoList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This reports use only. It has no side effect.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ToDoList_IsInstantiated() As Boolean
		Get
			Return _projectQuality_ToDoList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built lazily and cached in the backing field.
	''' </summary>
	Public ReadOnly Property ProjectQuality_ToDoList() As TELRAREL.Common.DAL.Silos.ProjectQuality_ToDoList.API
		Get
			If _projectQuality_ToDoList Is Nothing Then
				_projectQuality_ToDoList = New TELRAREL.Common.DAL.Silos.ProjectQuality_ToDoList.API(DBConnection.AppDbCredentials)
			End If
			_projectQuality_ToDoList_IsInstantiated = True
			Return _projectQuality_ToDoList
		End Get
	End Property

	' Private _projectStatus As TELRAREL.Common.DAL.Silos.ProjectStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True once ProjectStatus has been read.
	''' </summary>
	Public ReadOnly Property ProjectStatus_IsInstantiated() As Boolean
		Get
			Return _projectStatus_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The same instance is returned on every read after the first.
	''' </summary>
	Public ReadOnly Property ProjectStatus() As TELRAREL.Common.DAL.Silos.ProjectStatus.API
		Get
			If _projectStatus Is Nothing Then
				_projectStatus = New TELRAREL.Common.DAL.Silos.ProjectStatus.API(DBConnection.AppDbCredentials)
			End If
			_projectStatus_IsInstantiated = True
			Return _projectStatus
		End Get
	End Property

	' Private _projectType As TELRAREL.Common.DAL.Silos.ProjectType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Reading this does not create ProjectType.
	''' </summary>
	Public ReadOnly Property ProjectType_IsInstantiated() As Boolean
		Get
			Return _projectType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is constructed on first read. A constructor exception leaves the field empty for a
	''' retry.
	''' </summary>
	Public ReadOnly Property ProjectType() As TELRAREL.Common.DAL.Silos.ProjectType.API
		Get
			If _projectType Is Nothing Then
				_projectType = New TELRAREL.Common.DAL.Silos.ProjectType.API(DBConnection.AppDbCredentials)
			End If
			_projectType_IsInstantiated = True
			Return _projectType
		End Get
	End Property

	' Private _projectType_SimpleList As TELRAREL.Common.DAL.Silos.ProjectType_SimpleList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True after the first read of ProjectType_SimpleList.
	''' </summary>
	Public ReadOnly Property ProjectType_SimpleList_IsInstantiated() As Boolean
		Get
			Return _projectType_SimpleList_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily created and reused afterwards.
	''' </summary>
	Public ReadOnly Property ProjectType_SimpleList() As TELRAREL.Common.DAL.Silos.ProjectType_SimpleList.API
		Get
			If _projectType_SimpleList Is Nothing Then
				_projectType_SimpleList = New TELRAREL.Common.DAL.Silos.ProjectType_SimpleList.API(DBConnection.AppDbCredentials)
			End If
			_projectType_SimpleList_IsInstantiated = True
			Return _projectType_SimpleList
		End Get
	End Property

	' Private _projectTypeEfficiency As TELRAREL.Common.DAL.Silos.ProjectTypeEfficiency.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This checks use without constructing ProjectTypeEfficiency.
	''' </summary>
	Public ReadOnly Property ProjectTypeEfficiency_IsInstantiated() As Boolean
		Get
			Return _projectTypeEfficiency_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The credentials are bound when this is first read.
	''' </summary>
	Public ReadOnly Property ProjectTypeEfficiency() As TELRAREL.Common.DAL.Silos.ProjectTypeEfficiency.API
		Get
			If _projectTypeEfficiency Is Nothing Then
				_projectTypeEfficiency = New TELRAREL.Common.DAL.Silos.ProjectTypeEfficiency.API(DBConnection.AppDbCredentials)
			End If
			_projectTypeEfficiency_IsInstantiated = True
			Return _projectTypeEfficiency
		End Get
	End Property

	' Private _projectTypeExtensionType As TELRAREL.Common.DAL.Silos.ProjectTypeExtensionType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until ProjectTypeExtensionType is read.
	''' </summary>
	Public ReadOnly Property ProjectTypeExtensionType_IsInstantiated() As Boolean
		Get
			Return _projectTypeExtensionType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One cached instance is built on first read.
	''' </summary>
	Public ReadOnly Property ProjectTypeExtensionType() As TELRAREL.Common.DAL.Silos.ProjectTypeExtensionType.API
		Get
			If _projectTypeExtensionType Is Nothing Then
				_projectTypeExtensionType = New TELRAREL.Common.DAL.Silos.ProjectTypeExtensionType.API(DBConnection.AppDbCredentials)
			End If
			_projectTypeExtensionType_IsInstantiated = True
			Return _projectTypeExtensionType
		End Get
	End Property

	' Private _providerType As TELRAREL.Common.DAL.Silos.ProviderType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is side-effect free. Only a read of ProjectType sets it.
	''' </summary>
	Public ReadOnly Property ProviderType_IsInstantiated() As Boolean
		Get
			Return _providerType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on demand and then reused.
	''' </summary>
	Public ReadOnly Property ProviderType() As TELRAREL.Common.DAL.Silos.ProviderType.API
		Get
			If _providerType Is Nothing Then
				_providerType = New TELRAREL.Common.DAL.Silos.ProviderType.API(DBConnection.AppDbCredentials)
			End If
			_providerType_IsInstantiated = True
			Return _providerType
		End Get
	End Property

	' Private _qualityDesc As TELRAREL.Common.DAL.Silos.QualityDesc.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after QualityDesc is first read.
	''' </summary>
	Public ReadOnly Property QualityDesc_IsInstantiated() As Boolean
		Get
			Return _qualityDesc_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is created lazily, once per AppDBService instance.
	''' </summary>
	Public ReadOnly Property QualityDesc() As TELRAREL.Common.DAL.Silos.QualityDesc.API
		Get
			If _qualityDesc Is Nothing Then
				_qualityDesc = New TELRAREL.Common.DAL.Silos.QualityDesc.API(DBConnection.AppDbCredentials)
			End If
			_qualityDesc_IsInstantiated = True
			Return _qualityDesc
		End Get
	End Property

	' Private _qualityRating As TELRAREL.Common.DAL.Silos.QualityRating.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Reading this flag never builds QualityRating.
	''' </summary>
	Public ReadOnly Property QualityRating_IsInstantiated() As Boolean
		Get
			Return _qualityRating_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The first read constructs the accessor, and later reads return it.
	''' </summary>
	Public ReadOnly Property QualityRating() As TELRAREL.Common.DAL.Silos.QualityRating.API
		Get
			If _qualityRating Is Nothing Then
				_qualityRating = New TELRAREL.Common.DAL.Silos.QualityRating.API(DBConnection.AppDbCredentials)
			End If
			_qualityRating_IsInstantiated = True
			Return _qualityRating
		End Get
	End Property

	' Private _questionInfoStatus As TELRAREL.Common.DAL.Silos.QuestionInfoStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True once QuestionInfoStatus has been read.
	''' </summary>
	Public ReadOnly Property QuestionInfoStatus_IsInstantiated() As Boolean
		Get
			Return _questionInfoStatus_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is built on first read with DBConnection.AppDbCredentials and then cached.
	''' </summary>
	Public ReadOnly Property QuestionInfoStatus() As TELRAREL.Common.DAL.Silos.QuestionInfoStatus.API
		Get
			If _questionInfoStatus Is Nothing Then
				_questionInfoStatus = New TELRAREL.Common.DAL.Silos.QuestionInfoStatus.API(DBConnection.AppDbCredentials)
			End If
			_questionInfoStatus_IsInstantiated = True
			Return _questionInfoStatus
		End Get
	End Property

	' Private _questionScreen As TELRAREL.Common.DAL.Silos.QuestionScreen.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This reports use without causing construction.
	''' </summary>
	Public ReadOnly Property QuestionScreen_IsInstantiated() As Boolean
		Get
			Return _questionScreen_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily constructed and reused on every later read.
	''' </summary>
	Public ReadOnly Property QuestionScreen() As TELRAREL.Common.DAL.Silos.QuestionScreen.API
		Get
			If _questionScreen Is Nothing Then
				_questionScreen = New TELRAREL.Common.DAL.Silos.QuestionScreen.API(DBConnection.AppDbCredentials)
			End If
			_questionScreen_IsInstantiated = True
			Return _questionScreen
		End Get
	End Property

	' Private _questionScreen_SortOrder As TELRAREL.Common.DAL.Silos.QuestionScreen_SortOrder.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until QuestionScreen_SortOrder is read.
	''' </summary>
	Public ReadOnly Property QuestionScreen_SortOrder_IsInstantiated() As Boolean
		Get
			Return _questionScreen_SortOrder_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One instance is created on first read and shared afterwards.
	''' </summary>
	Public ReadOnly Property QuestionScreen_SortOrder() As TELRAREL.Common.DAL.Silos.QuestionScreen_SortOrder.API
		Get
			If _questionScreen_SortOrder Is Nothing Then
				_questionScreen_SortOrder = New TELRAREL.Common.DAL.Silos.QuestionScreen_SortOrder.API(DBConnection.AppDbCredentials)
			End If
			_questionScreen_SortOrder_IsInstantiated = True
			Return _questionScreen_SortOrder
		End Get
	End Property

	' Private _questionSet As TELRAREL.Common.DAL.Silos.QuestionSet.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This checks use only. It does not create QuestionSet.
	''' </summary>
	Public ReadOnly Property QuestionSet_IsInstantiated() As Boolean
		Get
			Return _questionSet_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on demand. A failed construction is retried on the next read.
	''' </summary>
	Public ReadOnly Property QuestionSet() As TELRAREL.Common.DAL.Silos.QuestionSet.API
		Get
			If _questionSet Is Nothing Then
				_questionSet = New TELRAREL.Common.DAL.Silos.QuestionSet.API(DBConnection.AppDbCredentials)
			End If
			_questionSet_IsInstantiated = True
			Return _questionSet
		End Get
	End Property

	' Private _refreshIndexes As TELRAREL.Common.DAL.Silos.RefreshIndexes.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after the first read of RefreshIndexes.
	''' </summary>
	Public ReadOnly Property RefreshIndexes_IsInstantiated() As Boolean
		Get
			Return _refreshIndexes_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is created once and returned on every later read.
	''' </summary>
	Public ReadOnly Property RefreshIndexes() As TELRAREL.Common.DAL.Silos.RefreshIndexes.API
		Get
			If _refreshIndexes Is Nothing Then
				_refreshIndexes = New TELRAREL.Common.DAL.Silos.RefreshIndexes.API(DBConnection.AppDbCredentials)
			End If
			_refreshIndexes_IsInstantiated = True
			Return _refreshIndexes
		End Get
	End Property

	' Private _refreshViews As TELRAREL.Common.DAL.Silos.RefreshViews.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Querying this flag leaves RefreshViews unbuilt.
	''' </summary>
	Public ReadOnly Property RefreshViews_IsInstantiated() As Boolean
		Get
			Return _refreshViews_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The first read builds the accessor, and later reads reuse it.
	''' </summary>
	Public ReadOnly Property RefreshViews() As TELRAREL.Common.DAL.Silos.RefreshViews.API
		Get
			If _refreshViews Is Nothing Then
				_refreshViews = New TELRAREL.Common.DAL.Silos.RefreshViews.API(DBConnection.AppDbCredentials)
			End If
			_refreshViews_IsInstantiated = True
			Return _refreshViews
		End Get
	End Property

	' Private _remoteServer As TELRAREL.Common.DAL.Silos.RemoteServer.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True once RemoteServer has been read.
	''' </summary>
	Public ReadOnly Property RemoteServer_IsInstantiated() As Boolean
		Get
			Return _remoteServer_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' Credentials are taken at first access. The stored instance is reused thereafter.
	''' </summary>
	Public ReadOnly Property RemoteServer() As TELRAREL.Common.DAL.Silos.RemoteServer.API
		Get
			If _remoteServer Is Nothing Then
				_remoteServer = New TELRAREL.Common.DAL.Silos.RemoteServer.API(DBConnection.AppDbCredentials)
			End If
			_remoteServer_IsInstantiated = True
			Return _remoteServer
		End Get
	End Property

	' Private _remoteServer_UpdateScript As TELRAREL.Common.DAL.Silos.RemoteServer_UpdateScript.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This reports use without constructing RemoteServer_UpdateScript.
	''' </summary>
	Public ReadOnly Property RemoteServer_UpdateScript_IsInstantiated() As Boolean
		Get
			Return _remoteServer_UpdateScript_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily created and cached for the life of this AppDBService.
	''' </summary>
	Public ReadOnly Property RemoteServer_UpdateScript() As TELRAREL.Common.DAL.Silos.RemoteServer_UpdateScript.API
		Get
			If _remoteServer_UpdateScript Is Nothing Then
				_remoteServer_UpdateScript = New TELRAREL.Common.DAL.Silos.RemoteServer_UpdateScript.API(DBConnection.AppDbCredentials)
			End If
			_remoteServer_UpdateScript_IsInstantiated = True
			Return _remoteServer_UpdateScript
		End Get
	End Property

	' Private _remoteServerType As TELRAREL.Common.DAL.Silos.RemoteServerType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until RemoteServerType is read.
	''' </summary>
	Public ReadOnly Property RemoteServerType_IsInstantiated() As Boolean
		Get
			Return _remoteServerType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One instance is built on first read with DBConnection.AppDbCredentials.
	''' </summary>
	Public ReadOnly Property RemoteServerType() As TELRAREL.Common.DAL.Silos.RemoteServerType.API
		Get
			If _remoteServerType Is Nothing Then
				_remoteServerType = New TELRAREL.Common.DAL.Silos.RemoteServerType.API(DBConnection.AppDbCredentials)
			End If
			_remoteServerType_IsInstantiated = True
			Return _remoteServerType
		End Get
	End Property

	' Private _reportSection As TELRAREL.Common.DAL.Silos.ReportSection.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is side-effect free. Only reading ReportSection sets it.
	''' </summary>
	Public ReadOnly Property ReportSection_IsInstantiated() As Boolean
		Get
			Return _reportSection_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is constructed on demand and then reused.
	''' </summary>
	Public ReadOnly Property ReportSection() As TELRAREL.Common.DAL.Silos.ReportSection.API
		Get
			If _reportSection Is Nothing Then
				_reportSection = New TELRAREL.Common.DAL.Silos.ReportSection.API(DBConnection.AppDbCredentials)
			End If
			_reportSection_IsInstantiated = True
			Return _reportSection
		End Get
	End Property

	' Private _residenceStatus As TELRAREL.Common.DAL.Silos.ResidenceStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after ResidenceStatus is first read.
	''' </summary>
	Public ReadOnly Property ResidenceStatus_IsInstantiated() As Boolean
		Get
			Return _residenceStatus_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The first read creates the accessor, and later reads get the same object.
	''' </summary>
	Public ReadOnly Property ResidenceStatus() As TELRAREL.Common.DAL.Silos.ResidenceStatus.API
		Get
			If _residenceStatus Is Nothing Then
				_residenceStatus = New TELRAREL.Common.DAL.Silos.ResidenceStatus.API(DBConnection.AppDbCredentials)
			End If
			_residenceStatus_IsInstantiated = True
			Return _residenceStatus
		End Get
	End Property

	' Private _residenceType As TELRAREL.Common.DAL.Silos.ResidenceType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Reading this flag never builds ResidenceType.
	''' </summary>
	Public ReadOnly Property ResidenceType_IsInstantiated() As Boolean
		Get
			Return _residenceType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily constructed, once per AppDBService instance.
	''' </summary>
	Public ReadOnly Property ResidenceType() As TELRAREL.Common.DAL.Silos.ResidenceType.API
		Get
			If _residenceType Is Nothing Then
				_residenceType = New TELRAREL.Common.DAL.Silos.ResidenceType.API(DBConnection.AppDbCredentials)
			End If
			_residenceType_IsInstantiated = True
			Return _residenceType
		End Get
	End Property

	' Private _reviewStatus As TELRAREL.Common.DAL.Silos.ReviewStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True once ReviewStatus has been read.
	''' </summary>
	Public ReadOnly Property ReviewStatus_IsInstantiated() As Boolean
		Get
			Return _reviewStatus_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on first read and cached in the backing field.
	''' </summary>
	Public ReadOnly Property ReviewStatus() As TELRAREL.Common.DAL.Silos.ReviewStatus.API
		Get
			If _reviewStatus Is Nothing Then
				_reviewStatus = New TELRAREL.Common.DAL.Silos.ReviewStatus.API(DBConnection.AppDbCredentials)
			End If
			_reviewStatus_IsInstantiated = True
			Return _reviewStatus
		End Get
	End Property

	' Private _reviewStatus_FFEligibility As TELRAREL.Common.DAL.Silos.ReviewStatus_FFEligibility.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This checks use without creating ReviewStatus_FFEligibility.
	''' </summary>
	Public ReadOnly Property ReviewStatus_FFEligibility_IsInstantiated() As Boolean
		Get
			Return _reviewStatus_FFEligibility_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is created on demand. Later reads skip the constructor.
	''' </summary>
	Public ReadOnly Property ReviewStatus_FFEligibility() As TELRAREL.Common.DAL.Silos.ReviewStatus_FFEligibility.API
		Get
			If _reviewStatus_FFEligibility Is Nothing Then
				_reviewStatus_FFEligibility = New TELRAREL.Common.DAL.Silos.ReviewStatus_FFEligibility.API(DBConnection.AppDbCredentials)
			End If
			_reviewStatus_FFEligibility_IsInstantiated = True
			Return _reviewStatus_FFEligibility
		End Get
	End Property

	' Private _revokeAndGrant As TELRAREL.Common.DAL.Silos.RevokeAndGrant.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until RevokeAndGrant is read, then remains True.
	''' </summary>
	Public ReadOnly Property RevokeAndGrant_IsInstantiated() As Boolean
		Get
			Return _revokeAndGrant_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One shared instance is built on first read with DBConnection.AppDbCredentials.
	''' </summary>
	Public ReadOnly Property RevokeAndGrant() As TELRAREL.Common.DAL.Silos.RevokeAndGrant.API
		Get
			If _revokeAndGrant Is Nothing Then
				_revokeAndGrant = New TELRAREL.Common.DAL.Silos.RevokeAndGrant.API(DBConnection.AppDbCredentials)
			End If
			_revokeAndGrant_IsInstantiated = True
			Return _revokeAndGrant
		End Get
	End Property

	' Private _rowSecurity As TELRAREL.Common.DAL.Silos.RowSecurity.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This reports use only. It does not construct RowSecurity.
	''' </summary>
	Public ReadOnly Property RowSecurity_IsInstantiated() As Boolean
		Get
			Return _rowSecurity_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily created. A constructor exception leaves the field Nothing for a retry.
	''' </summary>
	Public ReadOnly Property RowSecurity() As TELRAREL.Common.DAL.Silos.RowSecurity.API
		Get
			If _rowSecurity Is Nothing Then
				_rowSecurity = New TELRAREL.Common.DAL.Silos.RowSecurity.API(DBConnection.AppDbCredentials)
			End If
			_rowSecurity_IsInstantiated = True
			Return _rowSecurity
		End Get
	End Property

	' Private _scheduleK1AvailabilityType As TELRAREL.Common.DAL.Silos.ScheduleK1AvailabilityType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after the first read of ScheduleK1AvailabilityType.
	''' </summary>
	Public ReadOnly Property ScheduleK1AvailabilityType_IsInstantiated() As Boolean
		Get
			Return _scheduleK1AvailabilityType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The cached instance is returned on every read after the first.
	''' </summary>
	Public ReadOnly Property ScheduleK1AvailabilityType() As TELRAREL.Common.DAL.Silos.ScheduleK1AvailabilityType.API
		Get
			If _scheduleK1AvailabilityType Is Nothing Then
				_scheduleK1AvailabilityType = New TELRAREL.Common.DAL.Silos.ScheduleK1AvailabilityType.API(DBConnection.AppDbCredentials)
			End If
			_scheduleK1AvailabilityType_IsInstantiated = True
			Return _scheduleK1AvailabilityType
		End Get
	End Property

	' Private _serverEdition As TELRAREL.Common.DAL.Silos.ServerEdition.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Querying this flag leaves ServerEdition unbuilt.
	''' </summary>
	Public ReadOnly Property ServerEdition_IsInstantiated() As Boolean
		Get
			Return _serverEdition_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is built once on first read and reused afterwards.
	''' </summary>
	Public ReadOnly Property ServerEdition() As TELRAREL.Common.DAL.Silos.ServerEdition.API
		Get
			If _serverEdition Is Nothing Then
				_serverEdition = New TELRAREL.Common.DAL.Silos.ServerEdition.API(DBConnection.AppDbCredentials)
			End If
			_serverEdition_IsInstantiated = True
			Return _serverEdition
		End Get
	End Property

	' Private _serviceLine As TELRAREL.Common.DAL.Silos.ServiceLine.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True once ServiceLine has been read.
	''' </summary>
	Public ReadOnly Property ServiceLine_IsInstantiated() As Boolean
		Get
			Return _serviceLine_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' Credentials are bound at first access only.
	''' </summary>
	Public ReadOnly Property ServiceLine() As TELRAREL.Common.DAL.Silos.ServiceLine.API
		Get
			If _serviceLine Is Nothing Then
				_serviceLine = New TELRAREL.Common.DAL.Silos.ServiceLine.API(DBConnection.AppDbCredentials)
			End If
			_serviceLine_IsInstantiated = True
			Return _serviceLine
		End Get
	End Property

	' Private _serviceLineRole As TELRAREL.Common.DAL.Silos.ServiceLineRole.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This checks use without constructing ServiceLineRole.
	''' </summary>
	Public ReadOnly Property ServiceLineRole_IsInstantiated() As Boolean
		Get
			Return _serviceLineRole_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is created lazily and kept for the life of this AppDBService.
	''' </summary>
	Public ReadOnly Property ServiceLineRole() As TELRAREL.Common.DAL.Silos.ServiceLineRole.API
		Get
			If _serviceLineRole Is Nothing Then
				_serviceLineRole = New TELRAREL.Common.DAL.Silos.ServiceLineRole.API(DBConnection.AppDbCredentials)
			End If
			_serviceLineRole_IsInstantiated = True
			Return _serviceLineRole
		End Get
	End Property

	' Private _sex As TELRAREL.Common.DAL.Silos.Sex.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This stays False until Sex is read.
	''' </summary>
	Public ReadOnly Property Sex_IsInstantiated() As Boolean
		Get
			Return _sex_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The first read builds the accessor, and later reads reuse it.
	''' </summary>
	Public ReadOnly Property Sex() As TELRAREL.Common.DAL.Silos.Sex.API
		Get
			If _sex Is Nothing Then
				_sex = New TELRAREL.Common.DAL.Silos.Sex.API(DBConnection.AppDbCredentials)
			End If
			_sex_IsInstantiated = True
			Return _sex
		End Get
	End Property

	' Private _signatureAuthorityRefType As TELRAREL.Common.DAL.Silos.SignatureAuthorityRefType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Reading this flag never creates SignatureAuthorityRefType.
	''' </summary>
	Public ReadOnly Property SignatureAuthorityRefType_IsInstantiated() As Boolean
		Get
			Return _signatureAuthorityRefType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' One instance is built on first read with DBConnection.AppDbCredentials.
	''' </summary>
	Public ReadOnly Property SignatureAuthorityRefType() As TELRAREL.Common.DAL.Silos.SignatureAuthorityRefType.API
		Get
			If _signatureAuthorityRefType Is Nothing Then
				_signatureAuthorityRefType = New TELRAREL.Common.DAL.Silos.SignatureAuthorityRefType.API(DBConnection.AppDbCredentials)
			End If
			_signatureAuthorityRefType_IsInstantiated = True
			Return _signatureAuthorityRefType
		End Get
	End Property

	' Private _sIPType As TELRAREL.Common.DAL.Silos.SIPType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is True after SIPType is first read.
	''' </summary>
	Public ReadOnly Property SIPType_IsInstantiated() As Boolean
		Get
			Return _sIPType_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' This is lazily constructed and returned unchanged on later reads.
	''' </summary>
	Public ReadOnly Property SIPType() As TELRAREL.Common.DAL.Silos.SIPType.API
		Get
			If _sIPType Is Nothing Then
				_sIPType = New TELRAREL.Common.DAL.Silos.SIPType.API(DBConnection.AppDbCredentials)
			End If
			_sIPType_IsInstantiated = True
			Return _sIPType
		End Get
	End Property

	' Private _spouseDeduction As TELRAREL.Common.DAL.Silos.SpouseDeduction.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This becomes True once SpouseDeduction has been read.
	''' </summary>
	Public ReadOnly Property SpouseDeduction_IsInstantiated() As Boolean
		Get
			Return _spouseDeduction_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' The accessor is built on demand and cached in the backing field.
	''' </summary>
	Public ReadOnly Property SpouseDeduction() As TELRAREL.Common.DAL.Silos.SpouseDeduction.API
		Get
			If _spouseDeduction Is Nothing Then
				_spouseDeduction = New TELRAREL.Common.DAL.Silos.SpouseDeduction.API(DBConnection.AppDbCredentials)
			End If
			_spouseDeduction_IsInstantiated = True
			Return _spouseDeduction
		End Get
	End Property

	' Private _sQLAccess As TELRAREL.Common.DAL.Silos.SQLAccess.API ' repeat: declared in AppDBService.vb
	Public ReadOnly Property SQLAccess_IsInstantiated() As Boolean
		Get
			Return _sQLAccess_IsInstantiated
		End Get
	End Property

End Class
End Namespace
