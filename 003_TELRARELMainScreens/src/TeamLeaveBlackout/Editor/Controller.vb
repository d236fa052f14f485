' Connects the editor's Delete, Save and Close buttons and both date pickers to handler methods on
' the configuration's business-logic object. Building a Controller does nothing else.
Option Explicit On
Option Strict On
Option Infer On

Namespace TeamLeaveBlackout.Editor

Public Class Controller

#Region "Public Sub New"

    Public Sub New(ByVal config As Configuration)

        ' config must already hold Fields and BusinessLogic, because every control and handler
        ' used here is read from them.
        With config

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.FromDateDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateDatePicker_ValueChanged
            AddHandler .Fields.ToDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDateDatePicker_ValueChanged

        End With

    End Sub

#End Region

End Class

End Namespace
