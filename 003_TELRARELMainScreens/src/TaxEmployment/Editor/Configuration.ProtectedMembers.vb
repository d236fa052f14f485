' Keyboard-focus helpers for the editor's dialog form: finding the next tab stop, moving focus
' forward or back, and focusing the first tab stop, all delegating to the form's WinForms
' tab-order methods.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace TaxEmployment.Editor
Partial Public Class Configuration

    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

        ' The recursion skips controls with TabStop off; currentIndex counts steps, so with limit
        ' 50 the 51st call returns Nothing, as does running off the end of the tab order.
        currentIndex+=1
        If currentIndex > limit Then Return Nothing

        dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            Return nextControl
        End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub


    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control, searching nested
        ' containers.
        Screen.SelectNextControl(Screen, True, true, true, true)
        If TypeOf Screen.ActiveControl is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection
        End If
    End Sub


End Class
End Namespace
