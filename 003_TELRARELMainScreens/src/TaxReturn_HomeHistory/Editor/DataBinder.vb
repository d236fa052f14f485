' Loads the data for one tax return into the shared SCREENDATA and Grid_DATA caches and copies it
' onto Fields. RefreshControls seeds TaxReturnID on the first load, reads the single context row
' and copies three boolean flags. Refresh_Grid fetches the home history list, adds bookkeeping
' columns and merges pending error rows held on the grid. It then hands the table to the grid with
' permissions set. Failed loads become ScreenDataException, which is routed to SetAbortAndClose.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxReturn_HomeHistory.Editor

Namespace TaxReturn_HomeHistory.Editor
Public Class DataBinder

#Region "Private Members"

    Private ReadOnly _cfg As Configuration

#End Region

    ''' <summary>
    ''' Cleared after each RefreshControls; while True, Configuration.Refresh reloads the controls.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#Region "Constructor"

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

#End Region

    ''' <summary>
    ''' This will load the SCREENDATA from the Database
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadScreenData()

        Dim screenFields As Fields = _cfg.Fields

        Dim screenItem As CacheItem

        ' SCREENDATA context data
        '
        If screenFields.TaxReturnID.HasValue Then
            ' The result must be a successful single row. A failed call or any other row count
            ' throws, with a different second argument for each case.
            screenItem = RENNONOR.DataLayer.TaxReturn_HomeHistory.Get(screenFields.TaxReturnID, Nothing)
            If screenItem.Success = False Then
                Throw New ScreenDataException(screenItem, False, False)
            ElseIf screenItem.IsSingleRow = False Then
                Throw New ScreenDataException(screenItem, True, False)
            Else
                SCREENDATA.CacheItem = screenItem
            End If
        Else
            ' Without a TaxReturnID there is no context row, and the cache is emptied.
            SCREENDATA.CacheItem = Nothing
        End If

    End Sub

    ''' <summary>
    ''' This refreshes the screen controls with current values of the SCREENDATA context.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshControls()

        Dim screenFields As Fields = _cfg.Fields

        WFSV.IsSuppressEvents = True

        ' get SCREENDATA from the database 
        '
        If _cfg.IsInitialised = False Then

            ' On the first load the flags are reset and TaxReturnID is taken from SpawnParameters
            ' before the data is read.
            screenFields.HasTaxHomeHistory = False
            screenFields.IsNotValidNationality = False
            screenFields.TaxReturnID = Nothing
            screenFields.TaxReturnStatusID_IsFinal = False
            screenFields.TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        End If

        ' LoadScreenData throws rather than setting the abort flag, so its exceptions reach the
        ' caller's handler in Configuration.Refresh.
        Me.LoadScreenData()

        If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Exit Sub
        End If

        If screenFields.TaxReturnID.HasValue Then
            ' Each flag is copied only when a TaxReturnID exists. Without one, it is forced False
            ' only on the first load, and later refreshes keep the previous value.
            screenFields.HasTaxHomeHistory = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_HomeHistory.Fields.HASTAXHOMEHISTORY, True)
        End If

        If Not screenFields.TaxReturnID.HasValue AndAlso _cfg.IsInitialised = False Then
            screenFields.HasTaxHomeHistory = False
        End If

        If screenFields.TaxReturnID.HasValue Then
            screenFields.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_HomeHistory.Fields.ISNOTVALIDNATIONALITY, True)
        End If

        If Not screenFields.TaxReturnID.HasValue AndAlso _cfg.IsInitialised = False Then
            screenFields.IsNotValidNationality = False
        End If

        If screenFields.TaxReturnID.HasValue Then
            screenFields.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_HomeHistory.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        End If

        If Not screenFields.TaxReturnID.HasValue AndAlso _cfg.IsInitialised = False Then
            screenFields.TaxReturnStatusID_IsFinal = False
        End If

        WFSV.IsSuppressEvents = False
        Me.IsDirty = False

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Sub Refresh_Grid()

        Dim screenFields As Fields = _cfg.Fields

        Try

            If screenFields.TaxReturnID.HasValue Then
                Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxHomeHistory_List.Get(screenFields.TaxReturnID)
                If Grid_DATA.CacheItem.Success = False Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                End If

                screenFields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.FullAccess
                Dim d As DataTable = Grid_DATA.CacheItem.Data
                ' Five bookkeeping columns are appended, so every loaded row starts valid, not
                ' deleted, unchanged and error free. Error rows are copied in by whole ItemArray,
                ' so they must share this column layout.
                d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})

                ' Add the Error Data held on the screenFields.Grid.ErrorData.
                ' The screenFields.Grid.ErrorData.Rows collection is the key identifier from which the column pk value can be retrieved from. For each row in this collection
                ' either add a new row to the d row collection or find the row in the d row collection that matches the screenFields.Grid.ErrorData.Rows row's pk value.
                '
                If Not screenFields.Grid.ErrorData Is Nothing Then

                    Dim errors As New System.Collections.Generic.List(Of String)

                    ' Error rows with a key overwrite the matching loaded row, or are reported
                    ' when that row is gone. Error rows without a key are inserted at the top as
                    ' new rows.
                    For Each row As DataRow In screenFields.Grid.ErrorData.Rows

                        Dim pk As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.TaxHomeHistoryID.ColumnName)

                        If pk.HasValue Then

                            '
                            ' LINQ: Retrieve the rows from d rows where the TaxHomeHistoryID column value in d row = value in supplied error row
                            '
                            Dim foundRows As IEnumerable(Of DataRow) = From row2 As DataRow In d.Rows Where row2.Field(Of Integer?)(Fields.Grid_Columns.TaxHomeHistoryID.ColumnName) = pk Select row2
                            If foundRows.Any() = False Then

                                Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Example: key 12 with error text "Date*Required" adds the key
                                ' column name, ": 12", a newline, then "*Required" and a newline.
                                errors.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TaxHomeHistoryID.ColumnName, pk, vbNewLine, If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")))

                            Else

                                d.Rows(d.Rows.IndexOf(foundRows.ElementAtOrDefault(0))).ItemArray = row.ItemArray

                            End If

                        Else
                            Dim drow As DataRow = d.NewRow
                            drow.ItemArray = row.ItemArray
                            d.Rows.InsertAt(drow, 0)

                        End If

                    Next


                    If errors.Count > 0 Then
                        MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errors.ToArray())), False)
                    End If

                    ' The error button is shown read-only when at least one error row landed in
                    ' the grid. Example: 3 error rows with 1 unmatched gives 3 > 1, so ReadOnly; 2
                    ' rows both unmatched gives AccessDenied.
                    If screenFields.Grid.ErrorData.Rows.Count > errors.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AccessDenied
                    End If

                    ' The grid now carries rows that were not saved, so it is marked dirty.
                    screenFields.Grid.IsDirty = True

                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AccessDenied
                    screenFields.Grid.IsDirty = False

                End If

                ' ErrorData is consumed once; the next refresh shows only database rows unless new
                ' errors are set.
                screenFields.Grid.ErrorData = Nothing

                screenFields.Grid.RefreshGrid(d, Nothing)
                screenFields.Grid.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
            Else
                ' Without a TaxReturnID no list is loaded and the grid is denied.
                screenFields.Grid.ControlPermissions.DesignPermissionType = PermissionType.AccessDenied
            End If

            screenFields.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            ' A critical error is raised for either catch path, even though the caller may also
            ' check the abort flag.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If

        End Try


    End Sub

End Class
End Namespace
