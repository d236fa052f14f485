' Loads one TaxReturn_USRetirement record into the screen's fields and saves the yes/no answer
' back through the data layer. RefreshControls drives loading. With events suppressed, it resets
' the fields on first use and takes the TaxReturnID from the spawn parameters. It then calls
' LoadScreenData to fill SCREENDATA.CacheItem, copies cached values into Fields and binds the
' combo box to a freshly fetched YNAnswer list. Main_PreSave runs ahead of Main_Save, which sends
' the TaxReturnID and the combo selection and writes the returned ID back.
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USRetirement.Editor
Public Class DataBinder
    
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared only when a refresh finishes its Try block without an exception, and after a
    ''' successful save; nothing here sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)

        Me._cfg = configuration

        Me.IsDirty = False
        
    End Sub
    
    ''' <summary>
    ''' Fills SCREENDATA.CacheItem for the current TaxReturnID, or clears it when there is none, so
    ''' later reads always work against a cache holding exactly one row.
    ''' </summary>
    Private Sub LoadScreenData()

        With Me._cfg.Fields

            'Special case for a new parent record, assume that no details exist yet => always insert

            If .TaxReturnID IsNot Nothing Then
            
                Dim loadedItem = RENNONOR.DataLayer.TaxReturn_USRetirement.Get(.TaxReturnID, Nothing)
                
                ' A failed fetch and a fetch returning zero or several rows both throw; the second
                ' constructor flag is True only for the row-count case.
                If Not loadedItem.Success Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(loadedItem, False, False)
                ElseIf Not loadedItem.IsSingleRow Then
                    Throw New TELRAREL.Common.Structures.ScreenDataException(loadedItem, True, False)
                End If
                
                SCREENDATA.CacheItem = loadedItem
            
            Else
                
                SCREENDATA.CacheItem = Nothing
                
            End If

        End With
        
    End Sub

    Public Sub RefreshControls()

        With Me._cfg.Fields
            
            ' Events are suppressed while fields and the combo box are set, so programmatic
            ' changes do not act as user edits; the Finally block restores them even when a load
            ' throws.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' Fields are cleared before the TaxReturnID is taken from the spawn parameters, so
            ' values from an earlier record cannot carry over.
            If Not Me._cfg.IsInitialised Then

                .ClientID = Nothing
                
                .IsNotValidNationality = False
                
                .TaxReturnID = Nothing
                
                .TaxReturnStatusID_IsFinal = False
                
                .USRetirementYNAnswerIDComboBox.SelectedValue = Nothing

                .TaxReturnID = Me._cfg.SpawnParameters.TaxReturnID
                
            End If
            
            Me.LoadScreenData()
            
            ' Returning here leaves IsDirty unchanged and skips the combo box binding.
            If Me._cfg.IsAbortAndClose Then
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'Refresh each of the controls on the screen

            If .TaxReturnID IsNot Nothing Then
                ' Each read is guarded by TaxReturnID because LoadScreenData set CacheItem to
                ' Nothing when there is no ID.
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USRetirement.Fields.CLIENTID, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USRetirement.Fields.ISNOTVALIDNATIONALITY, True)
            End If
            If .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_USRetirement.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            

            ' The yes/no list is refetched on every refresh, and a failed fetch throws before the
            ' combo box is bound with the ID field as value and the name field as text.
            SCREENDATA.USRetirementYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)

            If Not SCREENDATA.USRetirementYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USRetirementYNAnswerIDComboBox_CACHEITEM, False, False)
            End If

            .USRetirementYNAnswerIDComboBox.Initialize(
                SCREENDATA.USRetirementYNAnswerIDComboBox_CACHEITEM.Data,
                TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID,
                TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME
                )
            
            If .TaxReturnID IsNot Nothing Then
                .USRetirementYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USRetirement.Fields.USRETIREMENTYNANSWERID, True)
            End If

            Finally
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            Me.IsDirty = False

        End With
        
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function Main_PreSave() As Boolean

        With Me._cfg.Fields

            ' No check adds to this list, so the function returns True without a message; a new
            ' check must append its text before the count test.
            Dim issues As New List(Of String)

            If issues.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, issues), False)
            End If

            Return issues.Count = 0

        End With
        
    End Function

    ''' <summary>
    ''' On failure the fields keep their values and IsDirty is left as it was, while
    ''' HasRowVersionValidation is copied in both cases.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With Me._cfg.Fields

            'Call the save stored procedure.

            Dim procResult = RENNONOR.DataLayer.TaxReturn_USRetirement.Save(
                 .TaxReturnID,
                 .USRetirementYNAnswerIDComboBox.SelectedValue,
                 Nothing,
                 Nothing
                 )

            If procResult.Success Then

                'Get the new identity value from the return value,
                'Force the parent primary key textbox value to it

                .TaxReturnID = procResult.ReturnValue

                'Reset the dirty flag

                Me.IsDirty = False

            Else

                'Do any error logging/handling here

                If procResult.IsNotValidation Then

                    'Call common log error on form method

                    MainForm.LogScreenProcResultError(procResult)

                End If
                
                'Display the full 'user error message' to the user on the screen

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)

            End If

            'Apply the 'hasRowVersionValidation' flag to the configuration

            Me._cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            'Return the success flag

            Return procResult.Success

        End With
        
    End Function
End Class
End Namespace
