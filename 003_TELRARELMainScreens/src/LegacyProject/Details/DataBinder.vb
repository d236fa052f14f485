' Fills a legacy-project details screen from a single data-layer row. RefreshControls is the entry
' point: on the first pass it blanks every field in the configuration, takes the project ID from
' the spawn parameters, then calls LoadScreenData, which fetches the row and stores it in
' SCREENDATA.CacheItem. RefreshControls then copies each column from that cached row into the
' configuration's ID fields, text boxes and check box. WFSV.IsSuppressEvents is held on for the
' whole refresh so that values set in code do not fire handlers, and IsDirty is cleared once the
' controls match the stored row. GetScreenSubTitle returns the full name that the refresh loaded.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace LegacyProject.Details
    ''' <summary>
    ''' This class keeps only the configuration reference and the dirty flag. Loaded values and
    ''' controls live in _cfg.Fields, and the last fetched row lives in SCREENDATA.CacheItem.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Supplies Fields, SpawnParameters, IsInitialised and IsAbortAndClose, which every refresh
        ''' reads. It is assigned only in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor and at the end of a completed RefreshControls. The abort and
        ''' exception paths return before that reset, so the flag keeps its previous value on those
        ''' paths.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fields.LegacyProjectID must be set before this call, because it decides whether a fetch
        ''' happens at all. With an ID, a failed fetch throws ScreenDataException with both flags
        ''' False, and a result that is not exactly one row throws with the first flag True. Only a
        ''' single successful row is cached. Without an ID the cached item is set to Nothing, so
        ''' later reads must check the ID first.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .LegacyProjectID.HasValue Then

                    Dim itm As DAL.Framework.CacheItem = RENNONOR.DataLayer.LegacyProject.Get(.LegacyProjectID)

                    If itm.Success = False Then Throw New ScreenDataException(itm, False, False)
                    If itm.IsSingleRow = False Then Throw New ScreenDataException(itm, True, False)

                    SCREENDATA.CacheItem = itm

                Else

                    SCREENDATA.CacheItem = Nothing

                End If

            End With

        End Sub

        ''' <summary>
        ''' Example: on the first run with spawn ID 42, every field is blanked, the ID becomes 42,
        ''' that row is fetched and cached, and each control is filled from it. If the fetch returns
        ''' two rows, the exception from LoadScreenData escapes instead, with events re-enabled.
        ''' </summary>
        Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                ' Only an uninitialised screen is blanked. After initialisation, a refresh with an
                ' empty ID assigns none of the fields below, so the controls keep whatever they
                ' last showed.
                If _cfg.IsInitialised = False Then

                    .CanNotBeConverted = False
                    .ClientID = Nothing
                    .HasProject = False
                    .IsConvertible = False
                    .IsNotConvertible = False
                    .LegacyProjectFullName = Nothing
                    .LegacyProjectID = Nothing
                    .ProjectComplexityID = Nothing
                    .ProjectID = Nothing
                    .ProjectTypeID = Nothing
                    .TaxYearFrom = Nothing
                    .TaxYearTo = Nothing

                    .ActualFinishDateTextBox.Value = Nothing
                    .AdminCCHReportNameTextBox.Value = Nothing
                    .AdminUserDisplayNameTextBox.Value = Nothing
                    .CCHClientIDTextBox.Value = Nothing
                    .CCHClientSubIDTextBox.Value = Nothing
                    .CCHProjectComplexityTextBox.Value = Nothing
                    .CCHProjectIDTextBox.Value = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .CoordinatorCCHReportNameTextBox.Value = Nothing
                    .CoordinatorUserDisplayNameTextBox.Value = Nothing
                    .EndPointTextTextBox.Value = Nothing
                    .FileHolderCCHReportNameTextBox.Value = Nothing
                    .FileHolderUserDisplayNameTextBox.Value = Nothing
                    .FrontLoadDateTextBox.Value = Nothing
                    .FrontloaderCCHReportNameTextBox.Value = Nothing
                    .FrontloaderUserDisplayNameTextBox.Value = Nothing
                    .IsNotCompleteCheckBox.IsChecked = False
                    .MIDaysTextBox.Value = Nothing
                    .MIReceivedDateTextBox.Value = Nothing
                    .MISentToClientDateTextBox.Value = Nothing
                    .MISentToTCDateTextBox.Value = Nothing
                    .OfficeNameTextBox.Value = Nothing
                    .PreparerCCHReportNameTextBox.Value = Nothing
                    .PreparerUserDisplayNameTextBox.Value = Nothing
                    .ProjectComplexityNameTextBox.Value = Nothing
                    .ProjectNameTextBox.Value = Nothing
                    .ProjectOfficeTextBox.Value = Nothing
                    .ProjectStatusTextBox.Value = Nothing
                    .ProjectTypeCodeTextBox.Value = Nothing
                    .ReviewerCCHReportNameTextBox.Value = Nothing
                    .ReviewerUserDisplayNameTextBox.Value = Nothing
                    .SalesPersonCCHReportNameTextBox.Value = Nothing
                    .SalesPersonUserDisplayNameTextBox.Value = Nothing
                    .SignerCCHReportNameTextBox.Value = Nothing
                    .SignerUserDisplayNameTextBox.Value = Nothing
                    .TaxContactCCHReportNameTextBox.Value = Nothing
                    .TaxContactUserDisplayNameTextBox.Value = Nothing
                    .TaxYearTextTextBox.Value = Nothing

                    ' This assignment comes after the reset because the reset also clears
                    ' LegacyProjectID, and LoadScreenData reads it next.
                    .LegacyProjectID = _cfg.SpawnParameters.LegacyProjectID

                End If

                ' If the fetch throws, suppression is lifted before the rethrow so the screen's
                ' handlers are not left disabled.
                Try
                    LoadScreenData()
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try

                ' Checked after loading. When the flag is set, the controls keep their reset or
                ' previous values, and the method returns with events re-enabled and IsDirty
                ' unchanged.
                If _cfg.IsAbortAndClose Then

                    WFSV.IsSuppressEvents = False

                    Exit Sub

                End If

                ' Each line below reads one column from the cached row only when an ID is present.
                ' That is exactly when LoadScreenData stored a non-Nothing item, so the same check
                ' also guards against a null cache. Boolean columns go into flags and nullable
                ' integers go into the ID fields.
                If .LegacyProjectID.HasValue Then .CanNotBeConverted = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.LegacyProject.Fields.CANNOTBECONVERTED, True)
                If .LegacyProjectID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.LegacyProject.Fields.CLIENTID, True)
                If .LegacyProjectID.HasValue Then .HasProject = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.LegacyProject.Fields.HASPROJECT, True)
                ' With no ID on the first run, HasProject ends up False. After initialisation with
                ' no ID, it keeps its previous value.
                If .LegacyProjectID.HasValue = False AndAlso _cfg.IsInitialised = False Then .HasProject = False
                If .LegacyProjectID.HasValue Then .IsConvertible = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.LegacyProject.Fields.ISCONVERTIBLE, True)
                If .LegacyProjectID.HasValue Then .IsNotConvertible = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.LegacyProject.Fields.ISNOTCONVERTIBLE, True)
                If .LegacyProjectID.HasValue Then .LegacyProjectFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.LEGACYPROJECTFULLNAME, True)
                If .LegacyProjectID.HasValue Then .ProjectComplexityID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.LegacyProject.Fields.PROJECTCOMPLEXITYID, True)
                If .LegacyProjectID.HasValue Then .ProjectID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.LegacyProject.Fields.PROJECTID, True)
                If .LegacyProjectID.HasValue Then .ProjectTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.LegacyProject.Fields.PROJECTTYPEID, True)
                If .LegacyProjectID.HasValue Then .TaxYearFrom = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.LegacyProject.Fields.TAXYEARFROM, True)
                If .LegacyProjectID.HasValue Then .TaxYearTo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.LegacyProject.Fields.TAXYEARTO, True)

                ' Dates and the day count are read as nullable types, so these boxes can hold
                ' Nothing in the same way the reset leaves them.
                If .LegacyProjectID.HasValue Then .ActualFinishDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.LegacyProject.Fields.ACTUALFINISHDATE, True)
                If .LegacyProjectID.HasValue Then .AdminCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.ADMINCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .AdminUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.ADMINUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .CCHClientIDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.CCHCLIENTID, True)
                If .LegacyProjectID.HasValue Then .CCHClientSubIDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.CCHCLIENTSUBID, True)
                If .LegacyProjectID.HasValue Then .CCHProjectComplexityTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.CCHPROJECTCOMPLEXITY, True)
                If .LegacyProjectID.HasValue Then .CCHProjectIDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.CCHPROJECTID, True)
                If .LegacyProjectID.HasValue Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.CLIENTNAME, True)
                If .LegacyProjectID.HasValue Then .CoordinatorCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.COORDINATORCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .CoordinatorUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.COORDINATORUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .EndPointTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.ENDPOINTTEXT, True)
                If .LegacyProjectID.HasValue Then .FileHolderCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.FILEHOLDERCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .FileHolderUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.FILEHOLDERUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .FrontLoadDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.LegacyProject.Fields.FRONTLOADDATE, True)
                If .LegacyProjectID.HasValue Then .FrontloaderCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.FRONTLOADERCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .FrontloaderUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.FRONTLOADERUSERDISPLAYNAME, True)
                ' The check box is the only control read as a non-nullable Boolean.
                If .LegacyProjectID.HasValue Then .IsNotCompleteCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.LegacyProject.Fields.ISNOTCOMPLETE, True)
                ' Follows the HasProject rule: the box is forced unchecked only on an
                ' uninitialised screen with no ID.
                If .LegacyProjectID.HasValue = False AndAlso _cfg.IsInitialised = False Then .IsNotCompleteCheckBox.IsChecked = False
                If .LegacyProjectID.HasValue Then .MIDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.LegacyProject.Fields.MIDAYS, True)
                If .LegacyProjectID.HasValue Then .MIReceivedDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.LegacyProject.Fields.MIRECEIVEDDATE, True)
                If .LegacyProjectID.HasValue Then .MISentToClientDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.LegacyProject.Fields.MISENTTOCLIENTDATE, True)
                If .LegacyProjectID.HasValue Then .MISentToTCDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.LegacyProject.Fields.MISENTTOTCDATE, True)
                If .LegacyProjectID.HasValue Then .OfficeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.OFFICENAME, True)
                If .LegacyProjectID.HasValue Then .PreparerCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.PREPARERCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .PreparerUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.PREPARERUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .ProjectComplexityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.PROJECTCOMPLEXITYNAME, True)
                If .LegacyProjectID.HasValue Then .ProjectNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.PROJECTNAME, True)
                If .LegacyProjectID.HasValue Then .ProjectOfficeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.PROJECTOFFICE, True)
                If .LegacyProjectID.HasValue Then .ProjectStatusTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.PROJECTSTATUS, True)
                If .LegacyProjectID.HasValue Then .ProjectTypeCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.PROJECTTYPECODE, True)
                If .LegacyProjectID.HasValue Then .ReviewerCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.REVIEWERCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .ReviewerUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.REVIEWERUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .SalesPersonCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.SALESPERSONCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .SalesPersonUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.SALESPERSONUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .SignerCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.SIGNERCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .SignerUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.SIGNERUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .TaxContactCCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.TAXCONTACTCCHREPORTNAME, True)
                If .LegacyProjectID.HasValue Then .TaxContactUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.TAXCONTACTUSERDISPLAYNAME, True)
                If .LegacyProjectID.HasValue Then .TaxYearTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.LegacyProject.Fields.TAXYEARTEXT, True)

                ' Events are re-enabled only after every assignment, so none of the values loaded
                ' above reached change handlers.
                WFSV.IsSuppressEvents = False

                ' The controls now reflect the stored row, so no edits are pending.
                IsDirty = False

            End With

        End Sub

        Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Returns the full name loaded by the last refresh. It is Nothing when the first refresh
        ''' ran with no project ID, and it still holds the earlier name when a later refresh had no
        ''' ID.
        ''' </summary>
        Function GetScreenSubTitle() As String
            Return _cfg.Fields.LegacyProjectFullName
        End Function

    End Class
End Namespace
