Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Interfaces
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers

Namespace Project.Editor
	Partial Public Class DataBinder

#Region "NonDesignerCode"

		'This partial class will only contain code to handle the user interface

		Private ReadOnly _cfg As Configuration

		Private _IsDirty As Boolean = False
		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set(value As Boolean)
				_IsDirty = value
			End Set
		End Property

		Public Sub New(configuration As Configuration)
			IsDirty = False
			_cfg = configuration

			IsDirty = False
		End Sub

		Private Sub LoadScreenData()

			With _cfg.Fields

				'Load ProjectID data
				If .ProjectID IsNot Nothing Then
					Dim s As CacheItem = DataLayer.Project.Get(.ProjectID)
					If Not s.Success Then
						Throw New ScreenDataException(s, False, False)
					ElseIf Not s.IsSingleRow Then
						Throw New ScreenDataException(s, True, False)
					End If
					SCREENDATA.CacheItem = s
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With

		End Sub

		Public Sub RefreshControls()

			With _cfg.Fields

				'SUPPRESS EVENTS
				WFSV.IsSuppressEvents = True

				If Not _cfg.IsInitialised Then

					.LegacyProjectID = Nothing
					.ProjectFullName = Nothing
					.ProjectID = Nothing

					.CCHFormIDTextBox.Value = Nothing
					.ClientID = Nothing
					.FormQtyTextBox.Value = Nothing
					.IsUrgentCheckBox.IsChecked = False
					.NotesTextBox.Value = Nothing
					.ProjectComplexityIDComboBox.SelectedValue = Nothing
					.ProjectComplexityNotesTextBox.Value = Nothing
					.ProjectNameTextBox.Value = Nothing
					.ProjectTypeIDComboBox.SelectedValue = Nothing
					.TaxYearFromComboBox.SelectedValue = Nothing
					.TaxYearToComboBox.SelectedValue = Nothing

					.HasParentProject = False
					.FilingMethodIDComboBox.SelectedValue = Nothing
					.OfficeNameTextBox.Value = Nothing
					.ParentProjectIDComboBox.SelectedValue = Nothing

					.ProjectID = _cfg.SpawnParameters.ProjectID   'required for SpawningMechanism.EmbeddedPanel

				End If

				'Load data if this is a record edit
				Call LoadScreenData()

				If _cfg.IsAbortAndClose Then

					'UNSUPPRESS EVENTS
					WFSV.IsSuppressEvents = False

					Return
				End If


				'Set control values

				'ProjectID, LegacyProjectID
				If .ProjectID IsNot Nothing Then
					.LegacyProjectID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.LEGACYPROJECTID, True)
				End If
				If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.LegacyProjectID = _cfg.SpawnParameters.LegacyProjectID
				End If

				'ProjectID, ProjectFullName
				If .ProjectID IsNot Nothing Then
					.ProjectFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Project.Fields.PROJECTFULLNAME, True)
				End If

				'ProjectID, CCHFormID
				If .ProjectID IsNot Nothing Then
					.CCHFormIDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.CCHFORMID, True)
				End If

				'ProjectID, ClientID
				If .ProjectID IsNot Nothing Then
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.CLIENTID, True)
				End If
				If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.ClientID = _cfg.SpawnParameters.ClientID
				End If
				Call ClientIDSelector_SetDisplayValue()

				'ProjectID, FormQtyTextBox
				If .ProjectID IsNot Nothing Then
					.FormQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.FORMQTY, True)
				End If
				If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.FormQtyTextBox.Value = 1
				End If

				'ProjectID, IsUrgent
				If .ProjectID IsNot Nothing Then
					.IsUrgentCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Project.Fields.ISURGENT, True)
				End If
				If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.IsUrgentCheckBox.IsChecked = False
				End If

				'ProjectID, Notes
				If .ProjectID IsNot Nothing Then
					.NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Project.Fields.NOTES, True)
				End If

				'ProjectID, ProjectComplexityID
				SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM = DataLayer.ProjectComplexity.Get(Nothing)
				If Not SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM, False, False)
				Else
					.ProjectComplexityIDComboBox.Initialize(SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM.Data,
																							DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID,
																							DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)

					If .ProjectID IsNot Nothing Then
						.ProjectComplexityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.PROJECTCOMPLEXITYID, True)
					End If
					If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
						.ProjectComplexityIDComboBox.SelectedValue = _cfg.SpawnParameters.ProjectComplexityID
					End If

				End If


				'ProjectID, ProjectComplexityNotes
				If .ProjectID IsNot Nothing Then
					.ProjectComplexityNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Project.Fields.PROJECTCOMPLEXITYNOTES, True)
				End If

				'Project, Project Name
				If .ProjectID IsNot Nothing Then
					.ProjectNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Project.Fields.PROJECTNAME, True)
				End If

				'Project, Project Type ID combo box
				SCREENDATA.ProjectTypeIDComboBox_CACHEITEM = DataLayer.ProjectType_SimpleList.Get(.ProjectID Is Nothing, Nothing, Nothing, False)
				If Not SCREENDATA.ProjectTypeIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.ProjectTypeIDComboBox_CACHEITEM, False, False)
				Else
					.ProjectTypeIDComboBox.Initialize(SCREENDATA.ProjectTypeIDComboBox_CACHEITEM.Data,
																						DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID,
																						DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)

					If .ProjectID IsNot Nothing Then
						.ProjectTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.PROJECTTYPEID, True)
					End If
					If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
						.ProjectTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.ProjectTypeID
					End If

				End If

				'TaxYearFrom
				SCREENDATA.TaxYearFromComboBox_CACHEITEM = DataLayer.CalendarYear.Get(True, False, False, False, False, False, False, Nothing, False, True, Nothing)
				If Not SCREENDATA.TaxYearFromComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.TaxYearFromComboBox_CACHEITEM, False, False)
				Else
					.TaxYearFromComboBox.Initialize(SCREENDATA.TaxYearFromComboBox_CACHEITEM.Data,
																					DAL.Silos.CalendarYear.Fields.CALENDARYEAR,
																					DAL.Silos.CalendarYear.Fields.CALENDARYEAR)

					If .ProjectID IsNot Nothing Then
						.TaxYearFromComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.TAXYEARFROM, True)
					End If
					If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
						.TaxYearFromComboBox.SelectedValue = _cfg.SpawnParameters.TaxYearFrom
					End If

				End If

				'TaxYearTo
				SCREENDATA.TaxYearToComboBox_CACHEITEM = DataLayer.CalendarYear.Get(True, False, False, False, False, False, False, Nothing, False, True, Nothing)
				If Not SCREENDATA.TaxYearToComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.TaxYearToComboBox_CACHEITEM, False, False)
				Else
					.TaxYearToComboBox.Initialize(SCREENDATA.TaxYearToComboBox_CACHEITEM.Data,
																					DAL.Silos.CalendarYear.Fields.CALENDARYEAR,
																					DAL.Silos.CalendarYear.Fields.CALENDARYEAR)

					If .ProjectID IsNot Nothing Then
						.TaxYearToComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.TAXYEARTO, True)
					End If
					If .ProjectID Is Nothing AndAlso Not _cfg.IsInitialised Then
						.TaxYearToComboBox.SelectedValue = _cfg.SpawnParameters.TaxYearTo
					End If

				End If


				'Project, Has Parent Project ID
				If .ProjectID IsNot Nothing Then
					.HasParentProject = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Project.Fields.HASPARENTPROJECT, True)
				End If
				If .ProjectID Is Nothing AndAlso .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then
					.HasParentProject = DataLayer.ProjectType_SimpleList.Get(False, .ProjectTypeIDComboBox.SelectedValue, Nothing, False).GetSingleValue(Of Boolean)(DAL.Silos.ProjectType_SimpleList.Fields.HASPARENTPROJECT, True)
				End If

				'Project, Filing Method ID combo box
				If .HasParentProject Then
					.ParentProjectIDComboBox_Label.Caption = "Parent Project: *"
				Else
					.ParentProjectIDComboBox_Label.Caption = "Parent Project: "
				End If

				.FilingMethodIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable   'if the field is editable, but other fields on the project are disabled/readonly then the field turns read only
				SCREENDATA.FilingMethodIDComboBox_CACHEITEM = DataLayer.FilingMethod.Get()
				If Not SCREENDATA.FilingMethodIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.FilingMethodIDComboBox_CACHEITEM, False, False)
				Else
					.FilingMethodIDComboBox.Initialize(SCREENDATA.FilingMethodIDComboBox_CACHEITEM.Data,
																						DAL.Silos.FilingMethod.Fields.FILINGMETHODID,
																						DAL.Silos.FilingMethod.Fields.FILINGMETHODNAME)

					If .ProjectID IsNot Nothing Then
						.FilingMethodIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.FILINGMETHODID, True)
					End If
					If .ProjectID Is Nothing AndAlso .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then
						.FilingMethodIDComboBox.SelectedValue = DataLayer.ProjectType_SimpleList.Get(False, .ProjectTypeIDComboBox.SelectedValue, Nothing, False).GetSingleValue(Of Integer?)(DAL.Silos.ProjectType_SimpleList.Fields.DEFAULTFILINGMETHODID, True)
					End If

				End If

				'Project, Office Name
				If .ProjectID IsNot Nothing Then
					.OfficeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Project.Fields.OFFICENAME, True)
				End If
				If .ProjectID Is Nothing AndAlso .ClientID IsNot Nothing Then
					.OfficeNameTextBox.Value = DataLayer.Client.Get(.ClientID, Nothing).GetSingleValue(Of String)(DAL.Silos.Client.Fields.OFFICENAME, True)
				End If

				'Project, Parent Project ID combo box
				'NOTE: Requires Client
				If .ClientID IsNot Nothing Then
					.ParentProjectIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable   'if the field is editable, but other fields are disabled/readonly then the field turns read only
					SCREENDATA.ParentProjectIDComboBox_CACHEITEM = DataLayer.Project_SimpleList.Get(Nothing, .ClientID, True, .ProjectID Is Nothing)
					If Not SCREENDATA.ParentProjectIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.ParentProjectIDComboBox_CACHEITEM, False, False)
					Else
						.ParentProjectIDComboBox.Initialize(SCREENDATA.ParentProjectIDComboBox_CACHEITEM.Data,
																								DAL.Silos.Project_SimpleList.Fields.PROJECTID,
																								DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
					End If
				Else
					.ParentProjectIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled  'if the field is disabled, but other fields are editable/readonly then the field turtns disabled
				End If

				If .ProjectID IsNot Nothing Then
					.ParentProjectIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Project.Fields.PARENTPROJECTID, True)
				End If
				If .ProjectID Is Nothing AndAlso .ParentProjectIDComboBox.SelectedValue IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.ParentProjectIDComboBox_SelectedValueChanged(.ParentProjectIDComboBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If

				'UNSUPPRESS EVENTS
				WFSV.IsSuppressEvents = False

			End With

			IsDirty = False

		End Sub

		Public Sub SetControlInitialValues()

		End Sub
		Public Sub ClientIDSelector_SetDisplayValue()

			With _cfg.Fields

				If .ClientID IsNot Nothing Then
					Dim s As CacheItem = DataLayer.Client_Search.Get(Nothing, .ClientID, False)
					If Not s.Success Then
						Throw New ScreenDataException(s, False, False)
					ElseIf Not s.IsEmpty Then
						.ClientIDSelector.Value = s.Data.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME)
					Else
						.ClientIDSelector.Value = Nothing
					End If
				Else
					.ClientIDSelector.Value = Nothing
				End If

			End With

		End Sub


#End Region

#Region "DataBinding methods"

		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.ProjectFullName

		End Function

#End Region

	End Class

End Namespace
