Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports Xunit

Public Class PermissionTests
    <Fact>
    Public Sub ApplyPermissionType_HidesDisablesAndMakesReadOnly()
        Using box As New NonMaskedTextBox, button As New Button
            ' A StatePermissionType of Hidden hides the box by itself. It is set back to None so
            ' that the design permissions below decide what follows.
            box.ControlPermissions.StatePermissionType = PermissionType.Hidden
            box.ControlPermissions.ApplyPermissionType()
            Assert.False(box.Visible)
            box.ControlPermissions.StatePermissionType = PermissionType.None

            ' ReadOnly keeps the box shown but makes the inner editor read-only and switches the
            ' box to ReadOnlyBackColor.
            box.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            box.ControlPermissions.ApplyPermissionType()
            Assert.True(box.Visible)
            Assert.True(TextBoxTests.Editor(box).ReadOnly)
            Assert.Equal(box.ReadOnlyBackColor, box.BackColor)

            ' Applying Edit to the same box undoes the read-only editor, so applying a permission
            ' is not one-way.
            box.ControlPermissions.DesignPermissionType = PermissionType.Edit
            box.ControlPermissions.ApplyPermissionType()
            Assert.False(TextBoxTests.Editor(box).ReadOnly)

            button.ControlPermissions.DesignPermissionType = PermissionType.Disabled
            button.ControlPermissions.ApplyPermissionType()
            Assert.False(button.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ApplyPermissionType_FullAccessKeepsCaptionsOutOfTabOrder()
        ' Both controls get the same full-access permission, yet only the text box stays a tab
        ' stop; the label is skipped when tabbing.
        Using label As New RalnoRo.WinForms.Controls.Labels.Label, box As New NonMaskedTextBox
            For Each control As RalnoRo.WinForms.Controls.Base.BaseControl In {label, box}
                control.ControlPermissions.DesignPermissionType = PermissionType.Edit
                control.ControlPermissions.ApplyPermissionType()
            Next
            Assert.False(label.TabStop)
            Assert.True(box.TabStop)
        End Using
    End Sub

    <Fact>
    Public Sub ApplyPermissionType_ReadAccessLeavesFiltersUsable()
        ' With IsFilter set, View access still leaves the editor writable, so a filter can be
        ' typed into under read access.
        Using filter As New NonMaskedTextBox With {.IsFilter = True}
            filter.ControlPermissions.DesignPermissionType = PermissionType.View
            filter.ControlPermissions.ApplyPermissionType()
            Assert.False(TextBoxTests.Editor(filter).ReadOnly)
        End Using
    End Sub
End Class
