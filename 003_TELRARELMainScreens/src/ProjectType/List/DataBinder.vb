' Loads data for the project-type list screen. Refresh_Grid fetches project types for the current
' filter selections, adds bookkeeping columns, merges in any error rows held by the grid and
' rebinds it, reporting failures through the Configuration's abort path. RefreshMainFilters
' reloads both filter combo boxes, sets default or spawn-supplied selections on the first pass,
' and enables the Filter button according to Filters_IsValid. Both write the shared cache slots on
' FILTER_PANEL_DATA and Grid_DATA, which ShowScreen clears.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.ProjectType.List
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base


Namespace ProjectType.List

Public Class DataBinder

#Region " Fields:"

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set by other code; when True, Configuration.Refresh reloads the filter lists on its next
    ''' pass.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors:"

    Public Sub New(configuration As Configuration)

        _cfg = configuration

    End Sub

#End Region

#Region " Refresh Methods:"

    Public Sub Refresh_Grid()

        With _cfg.Fields

            Try
                Grid_DATA.CacheItem = RENNONOR.DataLayer.ProjectType.Get(.IsActiveFilterCheckBox.IsChecked, Nothing, .TaxAuthorityIDFilterComboBox.SelectedValue, .FilterExtensionTypeIDFilterComboBox.SelectedValue)

                ' A failed fetch becomes a ScreenDataException, caught below so the screen aborts
                ' with the data layer's messages.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                End If

                DirectCast(.Grid, BaseControl).ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                Dim data As DataTable = Grid_DATA.CacheItem.Data

                ' Five bookkeeping columns are appended to the loaded table with defaults: valid
                ' True, deleted, changed and error flag False, error text empty.
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' ErrorData holds rows carrying errors; each is merged into the freshly loaded
                ' table before binding.
                If .Grid.ErrorData IsNot Nothing Then

                    Dim errorInsertions As New List(Of String)
                    For Each errorrow As DataRow In .Grid.ErrorData.Rows

                        Dim ProjectTypeID As Integer? = errorrow.Field(Of Integer?)(Fields.Grid_Columns.ProjectTypeID.ColumnName)

                        ' A row with an ID replaces the loaded row with that ID, or is listed for
                        ' the user if that ID is no longer loaded; a row without an ID is inserted
                        ' at the top.
                        If ProjectTypeID.HasValue Then
                            ' A loaded row whose ID is Nothing compares as Nothing, which the
                            ' Where treats as no match.
                            Dim row As IEnumerable(Of DataRow) = From r As DataRow In data.Rows
                                Where r.Field(Of Integer?)(Fields.Grid_Columns.ProjectTypeID.ColumnName) = ProjectTypeID
                                Select r

                            If Not row.Any Then
                                Dim errorText As String = errorrow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each line holds the ID column's name, the ID, a line break, then
                                ' the error text from its first '*' onward; for example, text "Row
                                ' bad * Name required" keeps "* Name required".
                                errorInsertions.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ProjectTypeID.ColumnName, ProjectTypeID, vbNewLine, String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbNewLine) & ""))
                            Else
                                ' ItemArray copies every value, including the bookkeeping columns,
                                ' so the error row's layout must match the loaded table column for
                                ' column.
                                data.Rows(data.Rows.IndexOf(row(0))).ItemArray = errorrow.ItemArray
                            End If
                        Else
                            Dim r As DataRow = data.NewRow
                            r.ItemArray = errorrow.ItemArray
                            data.Rows.InsertAt(r, 0)
                        End If

                    Next

                    If errorInsertions.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorInsertions.ToArray)), False)
                    End If

                    ' Turn on the error button column if not all the error grid rows are in the data:
                    If .Grid.ErrorData.Rows.Count > errorInsertions.Count Then
                        ' The error column shows when at least one error row reached the grid: 3
                        ' error rows with 1 unmatched gives 3 > 1, so ReadOnly; 3 with 3 unmatched
                        ' gives Denied.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Denied
                    End If

                    ' Marks the grid dirty whenever error rows were present, even if none could be
                    ' shown.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Denied
                    .Grid.IsDirty = False
                End If

                ' Cleared so the same error rows are not merged again on the next load.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(data, Nothing)
                DirectCast(.Grid, BaseControl).ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' The abort is reported here, and Configuration.Refresh then sees IsAbortAndClose
                ' and stops.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Refresh content of main filters.
    ''' </summary>
    Public Sub RefreshMainFilters()

        Dim f As Fields = _cfg.Fields

        ' Events stay suppressed while lists and selections are set; the flag is cleared again
        ' before each throw so a failed load does not leave it on.
        Settings.WFSV.IsSuppressEvents = True

        ' Initialisation values:

        ' Set all main values only when the screen is first initialised:
        If Not _cfg.IsInitialised Then
            ' First pass only: selections are cleared and the active checkbox unchecked before the
            ' lists load.
            f.TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
            f.FilterExtensionTypeIDFilterComboBox.SelectedValue = Nothing
            f.IsActiveFilterCheckBox.IsChecked = False
        End If

        ' TaxAuthorityID filter:

        FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = RENNONOR.DataLayer.TaxAuthority.Get(False, Nothing)

        ' Both lists are fetched again on every call, not only on the first pass.
        If Not FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Success Then
            Settings.WFSV.IsSuppressEvents = False
            Throw New ScreenDataException(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM, False, False)
        Else
            ' Binds the combo box with the tax authority ID as its value and the name as its text.
            f.TaxAuthorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)
        End If

        ' FilterExtensionTypeID filter:

        FILTER_PANEL_DATA.FilterExtensionTypeID_CACHEITEM = RENNONOR.DataLayer.ExtensionType.Get(Nothing, False, Nothing)

        If Not FILTER_PANEL_DATA.FilterExtensionTypeID_CACHEITEM.Success Then
            Settings.WFSV.IsSuppressEvents = False
            Throw New ScreenDataException(FILTER_PANEL_DATA.FilterExtensionTypeID_CACHEITEM, False, False)
        Else
            f.FilterExtensionTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterExtensionTypeID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID, TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME)
        End If

        ' Screen Spawn Parameters:

        If Not _cfg.IsInitialised Then

            ' Set filters by the spawn parameter values:
            If _cfg.SpawnParameters.HasSpawnCallValue Then
                ' Set after the list is initialised so the spawn ID can match an item. With a
                ' spawn value the active checkbox stays unchecked from the first-pass reset;
                ' without one it defaults to checked.
                f.FilterExtensionTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterExtensionTypeID
            End If

            ' Set default filter values:
            If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                f.IsActiveFilterCheckBox.IsChecked = True
            End If
        End If

        Settings.WFSV.IsSuppressEvents = False

        ' --------------------------------------------------------------------------------------------------------------
        ' Set any business rules that will override default control settings based on *valid* filter selections:
        ' --------------------------------------------------------------------------------------------------------------

        If _cfg.DataBinder.Filters_IsValid Then    ' Enable the filter button only if it has filters that can be selected:
            ' Because Filters_IsValid returns True, the Filter button ends up enabled.
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
        End If


    End Sub

#End Region

#Region " Business Rules:"

    ''' <summary>
    ''' Screen-specific method checks if (for example) mandatory filters have been entered.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        ' No filter is mandatory here: the function returns True whatever is selected.
        Dim f As Fields = _cfg.Fields

        Return True
    End Function

#End Region

End Class

End Namespace
