Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Namespace ErrorLog.Editor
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
				If .ErrorLogID.HasValue Then
					' Fetched by ID alone. A failed call throws. A result other than exactly one
					' row also throws, with a different flag.
					Dim itm As Global.TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.ErrorLog.Get(ErrorLogID:= .ErrorLogID)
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
					.ErrorLogID = Nothing
					.ErrorTypeNameTextBox.Value = nothing
					.AddedDateTimeTextBox.Value = nothing
					.UserNameTextBox.Value = nothing
					.ScreenNameTextBox.Value = nothing
					.ErrorTextTextBox.Value = nothing
					.StackTraceTextBox.Value = nothing
					.ErrorLogID = _cfg.SpawnParameters.ErrorLogID

				End If

				LoadScreenData()

				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If
				' Without an ID, the fields keep their cleared values.
				If .ErrorLogID.HasValue Then
					Dim itm = SCREENDATA.CacheItem
					.EventName = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.ErrorLog.Fields.EVENTNAME, True)
					.ErrorTypeNameTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.ErrorLog.Fields.ERRORTYPENAME, True)
					.AddedDateTimeTextBox.Value = $"{itm.GetSingleValue(Of Date?)(Global.TELRAREL.Common.DAL.Silos.ErrorLog.Fields.ADDEDDATETIME, True):dd MMM yyyy HH:mm:ss}"
					.UserNameTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.ErrorLog.Fields.USERNAME, True)
					.ScreenNameTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.ErrorLog.Fields.SCREENNAME, True)
					.ErrorTextTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.ErrorLog.Fields.ERRORTEXT, True)
					.StackTraceTextBox.Value = itm.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.ErrorLog.Fields.STACKTRACE, True)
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
