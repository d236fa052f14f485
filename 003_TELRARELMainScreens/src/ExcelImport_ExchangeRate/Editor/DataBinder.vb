' Loads control values for the import dialog; only the progress text box is bound, and it is
' cleared on first load.
Imports RalnoRo.WinForms.Settings

Namespace ExcelImport_ExchangeRate.Editor

Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields

            '********************************************************************************************************************
            'SET BINDINGS:==========================================================================================================
            '********************************************************************************************************************

            WFSV.IsSuppressEvents = True

            ' Events stay suppressed while the value is set, and IsDirty is reset so that
            ' Configuration.Refresh skips rebinding until something marks it dirty again.
            If Not (_cfg.IsInitialised) Then
                .ImportProgressTextBox.Value = Nothing
            End If

            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

End Class
End Namespace
