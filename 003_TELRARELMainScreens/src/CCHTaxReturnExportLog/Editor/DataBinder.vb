' Loads one export log record and copies its values into the editor's Fields and controls. On the
' first load, RefreshControls clears the Fields and takes the log ID from SpawnParameters.
' LoadScreenData then fetches the row into SCREENDATA.CacheItem, and each field is read from that
' single row. Events stay suppressed during the load, and IsDirty is cleared at the end.
' GetScreenSubTitle reuses the loaded ClientName.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports TELRAREL.Common.DAL.Silos
Namespace CCHTaxReturnExportLog.Editor
	Public Class DataBinder
		#Region "     'Member variable definitions"

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Cleared by the constructor and after each completed refresh; Configuration.Refresh
		''' reloads the controls while it is True.
		''' </summary>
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
				' Without an ID no query runs and the cache item is cleared, so the record fields
				' stay empty.
				If .TaxReturnExportLogID.HasValue Then
					Dim itm As Global.TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.CCHTaxReturnExportLog.Get(Nothing, .TaxReturnExportLogID, Nothing, Nothing, Nothing)
					' A failed query throws, and so does any result that is not exactly one row.
					' The exception passes through RefreshControls to the caller's handler.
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
				' Only the first load resets the fields and reads the ID from SpawnParameters;
				' later refreshes reload using the ID already held.
				If _cfg.IsInitialised = False Then
					
					.ClientName = nothing
					.TaxReturnExportLogID = Nothing
					.TrafficLightID = Nothing
					.CCHExportStatusNameTextBox.Value = nothing
					.CCHReturnIDTextBox.Value = nothing
					.ErrorMessageTextBox.Value = nothing
					.WarningMessageTextBox.Value = nothing
					.TaxReturnExportLogID = _cfg.SpawnParameters.TaxReturnExportLogID
					
				End If

				LoadScreenData()

				' When the screen is already aborting, events are turned back on and the fields
				' are left untouched, with IsDirty unchanged.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If
				If .TaxReturnExportLogID.HasValue Then
					' Each read is guarded by the same ID check that decided whether a row was
					' loaded, so no column is read from an empty cache.
					.ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CLIENTNAME, True)
				End If
				
				If .TaxReturnExportLogID.HasValue Then
					.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.TRAFFICLIGHTID, True)
				End If
				
				If .TaxReturnExportLogID.HasValue Then
					.CCHExportStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CCHEXPORTSTATUSNAME, True)
				End If
				
				If .TaxReturnExportLogID.HasValue Then
					.CCHReturnIDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.CCHRETURNID, True)
				End If
				
				If .TaxReturnExportLogID.HasValue Then
					.ErrorMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.ERRORMESSAGE, True)
				End If
				
				If .TaxReturnExportLogID.HasValue Then
					.WarningMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Global.TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog.Fields.WARNINGMESSAGE, True)
				End If
				
				WFSV.IsSuppressEvents = False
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
			' ClientName stays Nothing until a record is loaded, so a screen without an ID gets no
			' subtitle.
			Return _cfg.Fields.ClientName
		End Function

		#End Region

	End Class
End Namespace
