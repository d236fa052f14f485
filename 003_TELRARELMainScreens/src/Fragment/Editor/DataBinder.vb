Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Exceptions
Imports TELRAREL.Common.Structures

Namespace Fragment.Editor
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration

#Region "Properties"

		Public Property IsDirty As Boolean = False

#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		'''     Get all relevant Data from Fragment Cache, where applicable
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields
				If .FragmentID.HasValue Then
					Dim cache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.Fragment.Get(.FragmentID)

					If Not cache.Success Then
						Throw New ScreenDataException(cache)
					ElseIf Not cache.IsSingleRow Then
						Throw New ScreenDataException(cache, True)
					End If
					SCREENDATA.CacheItem = cache
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With

		End Sub

		''' <summary>
		'''     Refresh the value of the controls on the screen, but do not reload the Cache
		''' </summary>
		''' <remarks></remarks>
		Public Sub RefreshControls()

			With _cfg.Fields
				Settings.WFSV.IsSuppressEvents = True

				' Only the first load resets values and takes the ID from spawn parameters. Later
				' refreshes reload the same FragmentID.
				If Not _cfg.IsInitialised Then
					.FragmentID = Nothing
					.WorksheetName = Nothing
					.FormattedFragmentTextTextBox.Value = Nothing
					.FragmentID = _cfg.SpawnParameters.FragmentID
				End If

				Try
					LoadScreenData()
				Catch
					Settings.WFSV.IsSuppressEvents = False
					Throw
				End Try

				' Events must be switched back on before leaving early.
				If _cfg.IsAbortAndClose Then
					Settings.WFSV.IsSuppressEvents = False
					Return
				End If

				' WorksheetName also becomes the header subtitle through GetScreenSubTitle.
				If .FragmentID.HasValue Then
					.WorksheetName =
						SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Fragment.Fields.WORKSHEETNAME)
				End If

				If .FragmentID.HasValue Then
					.FormattedFragmentTextTextBox.Value = SCREENDATA.CacheItem _
					.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Fragment.Fields.FORMATTEDFRAGMENTTEXT)
				End If

				Settings.WFSV.IsSuppressEvents = False
				' Cleared so Refresh does not reload again until the cache becomes invalid.
				IsDirty = False
			End With

		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		''' <summary>
		'''     Need this function here in case future developer wants to change default screen subtitle (Worksheet Name)
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.WorksheetName
		End Function

	End Class
End Namespace
