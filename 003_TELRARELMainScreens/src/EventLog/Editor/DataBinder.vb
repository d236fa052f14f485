Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Namespace EventLog.Editor
	Public Class DataBinder
		#Region "     'Member variable definitions"

		Private ReadOnly _cfg As Configuration
		Private _IsDirty As Boolean

		#End Region

		#Region "     'Read-Write properties"

		''' <summary>
		''' True if the content of the Screen is inconsistent with its parent record
        ''' </summary>
		Public Property IsDirty() As Boolean
			Get
				Return _IsDirty
			End Get
			Set
				_IsDirty = Value
			End Set
		End Property

		#End Region

		#Region "     'Initialisation and loading methods"

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
            IsDirty = False
		End Sub


		''' <summary>
		''' Loads all screen data from the database(s)
        ''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .EventLogID.HasValue Then
					' Fetched by ID alone. A failed call throws. A result other than exactly one
					' row also throws, with a different flag.
					Dim itm As Global.TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.EventLog.Get(EventLogID:= .EventLogID)
					If itm.Success = False Then Throw New ScreenDataException(itm, False, False)
					If itm.IsSingleRow = False Then Throw New ScreenDataException(itm, True, False)

					SCREENDATA.CacheItem = itm
				Else
					SCREENDATA.CacheItem = nothing
				End If
			End With
		End Sub

		#End Region

		#Region "     'Global public methods"

		''' <summary>
		''' Control values are loaded from the database into the Fields members
        ''' </summary>
		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True
				' First load only: clear every field, then take the ID from the spawn parameters.
				If _cfg.IsInitialised = False Then

					.EventName = nothing
					.EventLogID = Nothing
					.TrafficLightID = Nothing
					.EventStatusNameTextBox.Value = nothing
					.StartLocalDateTimeTextBox.Value = nothing
					.EndLocalDateTimeTextBox.Value = nothing
					.EventSecondsTextBox.Value = nothing
					.ParameterTextTextBox.Value = nothing
					.NotesTextBox.Value = nothing
					.EventLogID = _cfg.SpawnParameters.EventLogID

				End If

				LoadScreenData()

				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If
				' Without an ID, the fields keep their cleared values.
				If .EventLogID.HasValue Then
					Dim itm = SCREENDATA.CacheItem
					.EventName = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.EVENTNAME, True)
					.TrafficLightID = itm.GetSingleValue(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.TRAFFICLIGHTID, True)
					.EventStatusNameTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.COMPOSITEEVENTSTATUSNAME, True)
					.StartLocalDateTimeTextBox.Value = $"{itm.GetSingleValue(Of Date?)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.STARTLOCALDATETIME, True):dd MMM yyyy HH:mm:ss}"
					.EndLocalDateTimeTextBox.Value = $"{itm.GetSingleValue(Of Date?)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.ENDLOCALDATETIME, True):dd MMM yyyy HH:mm:ss}"
					.EventSecondsTextBox.Value = $"{itm.GetSingleValue(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.EVENTSECONDS, True):n0}"
					.ParameterTextTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.PARAMETERTEXT, True)
					.NotesTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.EventLog.Fields.NOTES, True)
				End If

				WFSV.IsSuppressEvents = False
				' After a reload the screen matches the record again.
				Me.IsDirty = False
			End With
		End Sub

		''' <summary>
		''' Sets and stores the intial values of all relevant controls
        ''' </summary>
		Public Sub SetControlInitialValues()

		End Sub

		#End Region

		#Region "     'Application flow methods"

		''' <summary>
		''' Sets the Screen Sub Title on the main MDI header
        ''' </summary>
		Public Function GetScreenSubTitle() As String
			' The subtitle is the event name. It is Nothing when no record is loaded.
			Return _cfg.Fields.EventName
		End Function

		#End Region

	End Class
End Namespace
