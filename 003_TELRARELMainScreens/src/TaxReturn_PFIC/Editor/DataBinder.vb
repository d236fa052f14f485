' Binds a TaxReturn_PFIC screen to its data. It loads one tax-return row and YNAnswer lists into
' the Configuration's fields and combo boxes, fills a grid from the TaxPFIC_List rows for that
' return, and saves the three answers back. RefreshControls resets the fields on the first pass
' and calls LoadScreenData to place the row in SCREENDATA.CacheItem. It then reads each value from
' that row only when a TaxReturnID exists. Refresh_Grid merges any rows held in the grid's
' ErrorData onto the fresh list. Main_Save stores the returned ID in Fields.TaxReturnID, so later
' refreshes load the saved record.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Classes
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_PFIC
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Designer
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_PFIC.Editor

' ReSharper disable once CheckNamespace
Public Class DataBinder

#Region "Atts & props"

   ''' <summary>
   ''' Every public method reads and writes screen state through this object: its Fields, the
   ''' initialise and abort flags, the spawn parameters and the row-version result.
   ''' </summary>
   Private ReadOnly _cfg As Configuration
   ''' <summary>
   ''' Only ever set to False here: by the constructor, at the end of a completed RefreshControls
   ''' and after a successful Main_Save.
   ''' </summary>
   Public Property IsDirty As Boolean = False

#End Region

#Region "Ctor"

   Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
   End Sub

#End Region

#Region "Private functions"

   Private Sub LoadScreenData()
      With _cfg.Fields
         If .TaxReturnID.HasValue Then
            ' Precondition for every GetSingleValue call in RefreshControls: the fetch must
            ' succeed and return exactly one row. The two failure cases raise ScreenDataException
            ' with different flag arguments.
            Dim screenItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_PFIC.Get(.TaxReturnID, Nothing)
            If Not screenItem.Success Then Throw New ScreenDataException(screenItem, False, False)
            If Not screenItem.IsSingleRow Then Throw New ScreenDataException(screenItem, True, False)
            SCREENDATA.CacheItem = screenItem
         Else
            ' With no TaxReturnID the cache item is cleared, which is why each read in
            ' RefreshControls is guarded by TaxReturnID.HasValue.
            SCREENDATA.CacheItem = Nothing
         End If
      End With
   End Sub

#End Region

#Region "Main"

   Public Sub RefreshControls()
      With _cfg.Fields
         WFSV.IsSuppressEvents = True

         ' Only the first pass wipes the fields and takes TaxReturnID from the spawn parameters.
         ' Later passes keep the current ID, including one assigned by Main_Save.
         If Not _cfg.IsInitialised Then
            .ClientID = Nothing
            .HasTaxPFIC = False
            .IsNotValidNationality = False
            .TaxReturnID = Nothing
            .TaxReturnStatusID_IsFinal = False
            .VersionNo = Nothing
            .PFICCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
            .PFICStatementYNAnswerIDComboBox.SelectedValue = Nothing
            .PFICYNAnswerIDComboBox.SelectedValue = Nothing
            .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
         End If

         ' Must run before the reads below, since they all use the SCREENDATA.CacheItem it sets;
         ' any exception it throws propagates out of this method.
         LoadScreenData()
         ' Returns before any values are read, clearing the suppress flag on this exit as it is on
         ' the normal one.
         If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Exit Sub
         End If

         If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_PFIC.Fields.CLIENTID, True)
         If .TaxReturnID.HasValue Then .HasTaxPFIC = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_PFIC.Fields.HASTAXPFIC, True)
         If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_PFIC.Fields.ISNOTVALIDNATIONALITY, True)
         If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_PFIC.Fields.TAXRETURNSTATUSID_ISFINAL, True)
         If .TaxReturnID.HasValue Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_PFIC.Fields.VERSIONNO, True)

         ' Each combo box is initialised with its list (value YNANSWERID, display YNANSWERNAME)
         ' before its SelectedValue is taken from the row. The criteria list is fetched with a
         ' third argument of False, the other two with True.
         SCREENDATA.PFICCriteriaYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, False, Nothing)
         If Not SCREENDATA.PFICCriteriaYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PFICCriteriaYNAnswerIDComboBox_CACHEITEM, False, False)
         .PFICCriteriaYNAnswerIDComboBox.Initialize(SCREENDATA.PFICCriteriaYNAnswerIDComboBox_CACHEITEM.Data,
            DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

         If .TaxReturnID.HasValue Then .PFICCriteriaYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICCRITERIAYNANSWERID, True)

         SCREENDATA.PFICStatementYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
         If Not SCREENDATA.PFICStatementYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PFICStatementYNAnswerIDComboBox_CACHEITEM, False, False)
         .PFICStatementYNAnswerIDComboBox.Initialize(SCREENDATA.PFICStatementYNAnswerIDComboBox_CACHEITEM.Data,
            DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

         If .TaxReturnID.HasValue Then .PFICStatementYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICSTATEMENTYNANSWERID, True)

         SCREENDATA.PFICYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
         If Not SCREENDATA.PFICYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PFICYNAnswerIDComboBox_CACHEITEM, False, False)
         .PFICYNAnswerIDComboBox.Initialize(SCREENDATA.PFICYNAnswerIDComboBox_CACHEITEM.Data,
            DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

         If .TaxReturnID.HasValue Then .PFICYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICYNANSWERID, True)

         WFSV.IsSuppressEvents = False
         ' Values loaded from the database do not count as unsaved edits.
         IsDirty = False
      End With
   End Sub

   Public Sub SetControlInitialValues()
   End Sub

#End Region

#Region "Refresh_Grid_TaxPFIC"

   Public Sub Refresh_Grid()
      With _cfg.Fields
         Try

            'GRID
            If .TaxReturnID.HasValue Then
               ' The grid is only loaded when the screen holds a TaxReturnID; otherwise the else
               ' branch turns its design permission off.
               Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxPFIC_List.Get(.TaxReturnID)
               If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

               .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Create
               ' The status columns added next give every fetched row defaults of valid, not
               ' deleted, unchanged, no error flag and empty error text. Rows overlaid from
               ' ErrorData bring their own values.
               Dim dtSource As DataTable = Grid_DATA.CacheItem.Data

               'ADD IsValid, IsDeleted & HasChanged COLUMNS
               dtSource.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
               dtSource.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
               dtSource.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
               dtSource.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
               dtSource.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

               'OVERLAY ERROR DATA
               If .Grid.ErrorData IsNot Nothing Then
                  Dim lstMissingRowAffected As New List(Of String)
                  ' Three cases per error row: an ID that matches a fetched row replaces that row,
                  ' an ID with no match is reported to the user, and a row with no ID is new and
                  ' is inserted.
                  For Each row As DataRow In .Grid.ErrorData.Rows
                     Dim intRemoteID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.TaxPFICID.ColumnName)
                     If intRemoteID.HasValue Then
                        Dim rowFilter As IEnumerable(Of DataRow) = From drows As DataRow In dtSource.Rows Where drows.Field(Of Integer?)(Fields.Grid_Columns.TaxPFICID.ColumnName) = intRemoteID
                        If rowFilter.Any Then
                           Dim rowUpdate As IEnumerable(Of DataRow) = From dRows As DataRow In rowFilter
                           Dim indexkey As Integer = dtSource.Rows.IndexOf(rowUpdate(0))
                           ' ItemArray copies values by position, so ErrorData must have the same
                           ' column order as dtSource, including the added status columns.
                           dtSource.Rows(indexkey).ItemArray = row.ItemArray
                        Else
                           Dim colErrorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                           ' Keeps the error text from its first "*" onward. For example, "Row 4
                           ' *Amount required" gives "*Amount required" plus a line break.
                           Dim cellError As String = $"{colErrorText.Substring(colErrorText.IndexOf("*"c))}{vbCrLf}"
                           lstMissingRowAffected.Add($"{Fields.Grid_Columns.TaxPFICID.ColumnName}: {intRemoteID}{vbCrLf}{If(cellError, "")}")
                        End If
                     Else
                        Dim newRow As DataRow = dtSource.NewRow()
                        newRow.ItemArray = row.ItemArray
                        ' Unsaved new rows go to the top of the grid.
                        dtSource.Rows.InsertAt(newRow, 0)
                     End If
                  Next

                  If lstMissingRowAffected.Count > 0 Then
                     MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, lstMissingRowAffected.ToArray)}", False)
                  End If


                  ' The error button stays usable while at least one error row landed on the grid.
                  ' For example, 3 error rows with 1 missing gives 3 > 1, so Edit; 2 rows with 2
                  ' missing gives None.
                  If .Grid.ErrorData.Rows.Count > lstMissingRowAffected.Count Then
                     Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
                  Else
                     Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                  End If
                  ' Overlaid rows are not saved data, so the grid is marked dirty whenever
                  ' ErrorData was present.
                  .Grid.IsDirty = True
               Else
                  Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                  .Grid.IsDirty = False
               End If

               ' Cleared before refreshing so the same errors are not merged again on the next
               ' call.
               .Grid.ErrorData = Nothing
               .Grid.RefreshGrid(dtSource, Nothing)
               .Grid.ControlPermissions.DesignPermissionType = PermissionType.Create

            Else
               .Grid.ControlPermissions.DesignPermissionType = PermissionType.None
            End If

            ' Applied on both branches, after the design permission has been chosen.
            .Grid.ControlPermissions.ApplyPermissionType()

         Catch ex As ScreenDataException
            ' ScreenDataException passes its own message, parameter text and user message; any
            ' other exception passes only the exception.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PFIC\TaxReturn_PFIC.Editor\DataBinder.vb", NameOf(Refresh_Grid))
         Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PFIC\TaxReturn_PFIC.Editor\DataBinder.vb", NameOf(Refresh_Grid))
         Finally
            ' Runs whenever the abort flag is set, including when it was set before this call.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
         End Try
      End With
   End Sub

#End Region

#Region "Save"

   ''' <summary>
   ''' Joins all collected messages into one box and returns True only when the list is empty.
   ''' </summary>
   Public Function Main_PreSave() As Boolean
      With _cfg.Fields
         Dim errors As New List(Of String)

         If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
         End If
         Return errors.Count = 0
      End With
   End Function

   Public Function Main_Save() As Boolean
      With _cfg.Fields
         ' Arguments are positional: PFIC answer, TaxReturnID, the criteria answer and the
         ' statement answer, with Nothing in the remaining slots.
         Dim okSave As ProcResult = RENNONOR.DataLayer.TaxReturn_PFIC.Save(.PFICYNAnswerIDComboBox.SelectedValue, .TaxReturnID, Nothing, .PFICCriteriaYNAnswerIDComboBox.SelectedValue, .PFICStatementYNAnswerIDComboBox.SelectedValue, Nothing)
         If okSave.Success Then
            ' The returned ID replaces the screen's ID, so a newly created record is the one
            ' reloaded afterwards.
            .TaxReturnID = okSave.ReturnValue
            IsDirty = False
         Else
            ' Only failures flagged IsNotValidation are logged; validation failures are just shown
            ' to the user.
            If okSave.IsNotValidation Then MainForm.LogScreenProcResultError(okSave, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PFIC\TaxReturn_PFIC.Editor\DataBinder.vb", NameOf(Main_Save))
            MessageBoxHelper.ShowOK(okSave.UserErrorMessage(Nothing, Nothing), False)
         End If
         ' Copied whether the save succeeded or failed.
         _cfg.HasRowVersionValidation = okSave.HasRowVersionValidation
         Return okSave.Success
      End With
   End Function

#End Region

End Class
End Namespace
