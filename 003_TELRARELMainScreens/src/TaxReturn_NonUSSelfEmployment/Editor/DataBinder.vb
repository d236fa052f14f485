' Moves data between the data layer and the non-US self-employment editor fields held by the given
' Configuration. RefreshControls sets defaults and the spawned TaxReturnID on first use, calls
' LoadScreenData to put the return's single row into SCREENDATA.CacheItem, and then copies its
' flags and Yes/No answer into the fields. Refresh_Grid separately loads the self-employment list
' for the same TaxReturnID, merges error rows left on the grid, and sets the grid's permissions.
' Main_PreSave reports whether saving may go on, and Main_Save writes the answer back, keeping the
' returned ID and clearing IsDirty on success.
Imports System.Linq
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Data
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmployment.Editor.Fields
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmployment
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment_NonUSList
Imports TELRAREL.Common.DAL.Silos.YNAnswer
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports NonUSSelfEmploymentFields = TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmployment.Fields
Imports YNAnswerFields = TELRAREL.Common.DAL.Silos.YNAnswer.Fields


Namespace TaxReturn_NonUSSelfEmployment.Editor
  Public Class DataBinder
    ''' <summary>
    ''' Holds the fields, spawn parameters, and initialisation and abort state that every method
    ''' reaches through With _cfg.Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared by the constructor, at the end of RefreshControls and by a successful Main_Save;
    ''' nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub


    ''' <summary>
    ''' With no TaxReturnID the cache item is set to Nothing, so each read in RefreshControls is
    ''' guarded by the same TaxReturnID check.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        'Templates/BaseIncludes/DataBinder/RefreshControl.vb.inc
        If .TaxReturnID IsNot Nothing Then
          Dim cacheItem = RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.Get(
                                  .TaxReturnID,
                                  Nothing
                                )

          ' A failed fetch throws, and so does a successful fetch that is not exactly one row,
          ' which sets the second flag; the screen binds only to a single row.
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)

          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If


      End With
    End Sub


    ''' <summary>
    ''' Values are assigned while events are suppressed, so the change handlers do not fire.
    ''' Suppression is lifted on both the abort exit and the normal end.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True

        ' Defaults and the spawned TaxReturnID are applied only before initialisation. Later
        ' refreshes keep the current ID, such as one stored by Main_Save.
        If Not _cfg.IsInitialised Then
          'default non null control values here
          .HasTaxSelfEmployment_NonUS = False
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .NonUSSelfEmploymentYNAnswerIDComboBox.SelectedValue = Nothing

          'load spawn parameters
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        End If



        'load screen data
        LoadScreenData()


        ' Binding stops here once an abort is flagged, and events are re-enabled first so the
        ' screen is not left with them suppressed.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If


        'load data into controls
        If .TaxReturnID IsNot Nothing Then
          .HasTaxSelfEmployment_NonUS = SCREENDATA.CacheItem.GetSingleValue(
                                          Of Boolean)(NonUSSelfEmploymentFields.HASTAXSELFEMPLOYMENT_NONUS,
                                          True
                                          )
        End If
        If .TaxReturnID IsNot Nothing Then
          .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(
                                          Of Boolean)(NonUSSelfEmploymentFields.ISNOTVALIDNATIONALITY,
                                          True
                                          )
        End If
        If .TaxReturnID IsNot Nothing Then
          .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(
                                          Of Boolean)(NonUSSelfEmploymentFields.TAXRETURNSTATUSID_ISFINAL,
                                          True
                                          )
        End If

        ' The answer list is reloaded and the combo box initialised on every refresh, before
        ' SelectedValue is set below, so the stored answer ID is chosen from the freshly loaded
        ' items.
        SCREENDATA.NonUSSelfEmploymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.NonUSSelfEmploymentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.NonUSSelfEmploymentYNAnswerIDComboBox_CACHEITEM, False, False)
        .NonUSSelfEmploymentYNAnswerIDComboBox.Initialize(
                                  SCREENDATA.NonUSSelfEmploymentYNAnswerIDComboBox_CACHEITEM.Data,
                                  YNAnswerFields.YNANSWERID,
                                  YNAnswerFields.YNANSWERNAME
                        )

        If .TaxReturnID IsNot Nothing Then
          ' Read as Integer?, so a null answer in the row leaves the combo box with no selection.
          .NonUSSelfEmploymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(
                                    Of Integer?)(NonUSSelfEmploymentFields.NONUSSELFEMPLOYMENTYNANSWERID,
                                    True
                                    )
        End If

        WFSV.IsSuppressEvents = False

        ' Not Dirty code goes at the end because screen may become dirty again during _Init event
        ' controls will then be configured in the Publish event (just after _Init)
        Me.IsDirty = False

      End With
    End Sub


    Public Sub SetControlInitialValues()
    End Sub


    ''' <summary>
    ''' Any failure is turned into an abort through SetAbortAndClose rather than thrown to the
    ''' caller, and the Finally block reports it as a critical screen error.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields
        Try
          If .TaxReturnID IsNot Nothing Then
            Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.Get(
                                  .TaxReturnID
                                )

            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly

            ' The five status columns added below give each loaded row valid = True, deleted,
            ' changed and error flags = False, and empty error text, unless an error row
            ' overwrites them.
            Dim dt As DataTable = Grid_DATA.CacheItem.Data

            'Templates/BaseIncludes/DataBinder/RefreshGrid_SetUp.vb.inc
            dt.Columns.Add(
              New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With
                {.DefaultValue = True}
            )
            dt.Columns.Add(
              New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With
                {.DefaultValue = False}
            )
            dt.Columns.Add(
              New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With
                {.DefaultValue = False}
            )
            dt.Columns.Add(
              New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With
                {.DefaultValue = False}
            )
            dt.Columns.Add(
              New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With
                {.DefaultValue = ""}
            )

            'bind previous error data to grid - and populate error message
            If .Grid.ErrorData IsNot Nothing Then
              ' Collects a message for each error row whose id no longer matches a loaded row, so
              ' they can all be shown together in one message box.
              Dim errorRowsWithNoMatchingGridRow As New List(Of String)

              For Each errorRow As DataRow In .Grid.ErrorData.Rows
                Dim id As Integer? = errorRow.Field(Of Integer?)(Grid_Columns.TaxSelfEmploymentID.ColumnName)

                Dim gridRows As IEnumerable(Of DataRow)
                ' A null id marks an error row for a record that was never saved. It is reinserted
                ' at the top of the table so its entered values and error are shown again.
                If id Is Nothing Then
                  '+++++++++++++++++++++++++++++++++++++++++++
                  'ADD NEW ROW TO GRID
                  '+++++++++++++++++++++++++++++++++++++++++++
                  Dim newRow As DataRow = dt.NewRow
                  ' Copying ItemArray relies on the error rows having the same column layout as
                  ' dt, including the five added columns.
                  newRow.ItemArray = errorRow.ItemArray
                  dt.Rows.InsertAt(newRow, 0)
                Else
                  '+++++++++++++++++++++++++++++++++++++++++++
                  'UPDATE EXISTING GRID ROW
                  '+++++++++++++++++++++++++++++++++++++++++++
                  gridRows = From row As DataRow In dt.Rows
                             Where row.Field(Of Integer?)(Grid_Columns.TaxSelfEmploymentID.ColumnName) = id
                             Select row

                  ' When several rows share the id, only the first match is overwritten with the
                  ' error row's values.
                  If Not gridRows.Any Then
                    'error row has no matching grid row
                    Dim errorText As String = errorRow.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    ' The message gives the id column name, a colon and the id, then on the next
                    ' line the error text from its first asterisk onward.
                    errorRowsWithNoMatchingGridRow.Add(String.Format("{0}: {1}{2}{3}", Grid_Columns.TaxSelfEmploymentID.ColumnName, id, vbNewLine, errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine & ""))
                  Else
                    'existing grid row found with matching id
                    'so copy error data to grid row
                    'NB rows are matched by id column value
                    dt.Rows(dt.Rows.IndexOf(gridRows(0))).ItemArray = errorRow.ItemArray
                  End If
                End If '-- id Is Nothing
              Next

              If errorRowsWithNoMatchingGridRow.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errorRowsWithNoMatchingGridRow.ToArray)), False)
              End If

              ' For example, 3 error rows with 1 unmatched gives 3 > 1, so the error button
              ' becomes ReadWrite. If all 3 are unmatched it gets NoDataSecurity. Null-id rows are
              ' never counted as unmatched, so they always keep the button shown.
              If .Grid.ErrorData.Rows.Count > errorRowsWithNoMatchingGridRow.Count Then
                'may have more errors to show when save button is clicked - 
                'so make the save button visible.
                'NB: THIS ONE LINE WILL HAVE NO EFFECT IF THE SAVE BUTTON IS DISABLED DUE TO NO FINALDOCVERSION BEING AVAILABLE
                Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
              Else
                Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoDataSecurity
              End If

              ' Re-applied error rows stand for edits that are still unsaved, so the grid is
              ' marked dirty. Without error data it is clean.
              .Grid.IsDirty = True
            Else
              Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoDataSecurity
              .Grid.IsDirty = False
            End If

            ' Cleared so that a later refresh does not merge the same errors a second time.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(dt, Nothing)

            .Grid.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
          Else

            ' Without a TaxReturnID nothing is loaded and the grid gets NoDataSecurity instead of
            ' ReadOnly.
            .Grid.ControlPermissions.DesignPermissionType = PermissionType.NoDataSecurity

          End If

          ' Applied only after the design and runtime permission types above are set.
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          ' A ScreenDataException passes its own message, parameter text and user message on to
          ' the abort. Any other exception is recorded with no extra text.
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub


    ''' <summary>
    ''' Messages are joined one per line and shown in a single box, and the result is True only when
    ''' the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errors As New List(Of String)
        'Templates/BaseIncludes/DataBinder/Main_PreSave.vb.inc
        If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
        Return (errors.Count = 0)

      End With
    End Function


    Public Function Main_Save() As Boolean
      With _cfg.Fields
        'Templates/BaseIncludes/DataBinder/Main_Save.vb.inc
        Dim result As ProcResult
        ' Sends the current TaxReturnID and the selected Yes/No answer ID.
        result = RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.Save(
                                 .TaxReturnID,
                                 .NonUSSelfEmploymentYNAnswerIDComboBox.SelectedValue,
                                 Nothing,
                                 Nothing
                                 )

        If result.Success Then
          ' The returned value becomes TaxReturnID, so later refreshes and saves use the ID the
          ' save reports.
          .TaxReturnID = result.ReturnValue
          IsDirty = False

        Else
          ' Only non-validation failures are logged, but the user sees the error message in both
          ' cases.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied whether or not the save succeeded, so the configuration always reflects the
        ' latest save attempt.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        'return result to abort
        Return result.Success

      End With
    End Function


  End Class
End Namespace
