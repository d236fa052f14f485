' Holds the filter values for the Timesheet_List silo, turns them into stored procedure
' parameters, and builds filtered copies of loaded data in memory. The eleven nullable properties
' feed SQLParameters. ApplyLinq keeps the year and date range of the cached item and replaces the
' other eight filters, then filters MasterData locally instead of querying the database again.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Timesheet_List
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

	''' <summary>
	''' In ApplyLinq, a filter left Nothing matches every row.
	''' </summary>
	Public Property LocationID As Int32?
	Public Property TeamMemberUID As Int32?
	Public Property CostCentreID As Int32?
	Public Property ProjectID As Int32?
	Public Property TimesheetTypeID As Int32?
	Public Property TimesheetYear As Int32?
	Public Property DateFrom As DateTime?
	Public Property DateTo As DateTime?
	Public Property OfficeID As Int32?
	Public Property ClientID As Int32?
	Public Property TimesheetSubTypeID As Int32?

	''' <summary>
	''' Each read builds a new list of eleven input parameters from the current property values; the
	''' two dates are typed as Date and the rest as Int.
	''' </summary>
	Public ReadOnly Property SQLParameters As Generic.List(Of SqlParameter)
		Get
			Return New Generic.List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
				DAL.Helpers.ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
				DAL.Helpers.ParameterHelper.CreateParameter("CostCentreID", SqlDbType.Int, ParameterDirection.Input, CostCentreID),
				DAL.Helpers.ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID),
				DAL.Helpers.ParameterHelper.CreateParameter("TimesheetTypeID", SqlDbType.Int, ParameterDirection.Input, TimesheetTypeID),
				DAL.Helpers.ParameterHelper.CreateParameter("TimesheetYear", SqlDbType.Int, ParameterDirection.Input, TimesheetYear),
				DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
				DAL.Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
				DAL.Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
				DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
				DAL.Helpers.ParameterHelper.CreateParameter("TimesheetSubTypeID", SqlDbType.Int, ParameterDirection.Input, TimesheetSubTypeID)}
		End Get
	End Property

	''' <summary>
	''' Returns a second list holding the entries of a fresh SQLParameters read.
	''' </summary>
	Public ReadOnly Property LinqParameters As Generic.List(Of SqlParameter)
		Get
			Dim oReturn As New Generic.List(Of SqlParameter)
			oReturn.AddRange(SQLParameters)
			Return oReturn
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(LocationID As Int32?, TeamMemberUID As Int32?, CostCentreID As Int32?, ProjectID As Int32?, TimesheetTypeID As Int32?, TimesheetYear As Int32?, DateFrom As DateTime?, DateTo As DateTime?, OfficeID As Int32?, ClientID As Int32?, TimesheetSubTypeID As Int32?)
		Me.LocationID = LocationID
		Me.TeamMemberUID = TeamMemberUID
		Me.CostCentreID = CostCentreID
		Me.ProjectID = ProjectID
		Me.TimesheetTypeID = TimesheetTypeID
		Me.TimesheetYear = TimesheetYear
		Me.DateFrom = DateFrom
		Me.DateTo = DateTo
		Me.OfficeID = OfficeID
		Me.ClientID = ClientID
		Me.TimesheetSubTypeID = TimesheetSubTypeID
	End Sub

	Public Function ApplyLinq(LocationID As Int32?, TeamMemberUID As Int32?, CostCentreID As Int32?, ProjectID As Int32?, TimesheetTypeID As Int32?, OfficeID As Int32?, ClientID As Int32?, TimesheetSubTypeID As Int32?) As CacheItem
		' TimesheetYear, DateFrom and DateTo come from this item because ApplyLinq has no
		' arguments for them; the eight other filters are overwritten just below.
		Dim oItem As CacheItem = New CacheItem(Me.LocationID, Me.TeamMemberUID, Me.CostCentreID, Me.ProjectID, Me.TimesheetTypeID, TimesheetYear, DateFrom, DateTo, Me.OfficeID, Me.ClientID, Me.TimesheetSubTypeID)
		oItem.LocationID = LocationID
		oItem.TeamMemberUID = TeamMemberUID
		oItem.CostCentreID = CostCentreID
		oItem.ProjectID = ProjectID
		oItem.TimesheetTypeID = TimesheetTypeID
		oItem.OfficeID = OfficeID
		oItem.ClientID = ClientID
		oItem.TimesheetSubTypeID = TimesheetSubTypeID

		' Cache metadata is carried over so the filtered item reports the same identity, expiry
		' and max-rows state as its source.
		oItem.CacheItemID = Me.CacheItemID
		oItem.CacheExpiryMins = Me.CacheExpiryMins
		oItem.ExpiryDateTime = Me.ExpiryDateTime
		oItem.ProcName = Me.ProcName
		oItem.RootName = Me.RootName
		oItem.RootDisplayName = Me.RootDisplayName
		oItem.IsMaxRows = Me.IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim oFilteredRows As Generic.IEnumerable(Of DataRow)

			Try

				' Each clause passes when its filter is Nothing or when the row's column equals
				' it. A row with a null column fails a set filter, since comparing a null nullable
				' yields Nothing, which Where treats as false. With LocationID 3 and every other
				' filter Nothing, only rows whose LOCATIONID is 3 remain.
				oFilteredRows = From row As DataRow In MasterData
						Where
							(oItem.LocationID Is Nothing OrElse (oItem.LocationID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.LOCATIONID) = oItem.LocationID)) AndAlso
							(oItem.TeamMemberUID Is Nothing OrElse (oItem.TeamMemberUID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.TEAMMEMBERUID) = oItem.TeamMemberUID)) AndAlso
							(oItem.CostCentreID Is Nothing OrElse (oItem.CostCentreID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.COSTCENTREID) = oItem.CostCentreID)) AndAlso
							(oItem.ProjectID Is Nothing OrElse (oItem.ProjectID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.PROJECTID) = oItem.ProjectID)) AndAlso
							(oItem.TimesheetTypeID Is Nothing OrElse (oItem.TimesheetTypeID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.TIMESHEETTYPEID) = oItem.TimesheetTypeID)) AndAlso
							(oItem.OfficeID Is Nothing OrElse (oItem.OfficeID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.OFFICEID) = oItem.OfficeID)) AndAlso
							(oItem.ClientID Is Nothing OrElse (oItem.ClientID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.CLIENTID) = oItem.ClientID)) AndAlso
							(oItem.TimesheetSubTypeID Is Nothing OrElse (oItem.TimesheetSubTypeID IsNot Nothing AndAlso row.Field(Of Global.System.Int32?)(Fields.TIMESHEETSUBTYPEID) = oItem.TimesheetSubTypeID))
						Select row

			Catch ex As Exception
				' Errors raised while building the query are wrapped with the silo name, and the
				' original error is kept as the inner exception.
				Throw New Exception("Linq filtering exception for Timesheet_List", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches, MasterData
			' gets Clone, an empty table with the same columns.
			If oFilteredRows IsNot Nothing AndAlso oFilteredRows.Count > 0 Then
				oItem.MasterData = oFilteredRows.CopyToDataTable
			Else
				oItem.MasterData = MasterData.Clone
			End If
		Else
			' Copy duplicates both the schema and the rows, so the new item never shares a table
			' with this one.
			oItem.MasterData = MasterData.Copy
		End If

		Return oItem
	End Function
End Class
End Namespace
