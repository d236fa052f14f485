' Builds screens as nested TableLayoutPanel grids: a view's sections go down the outer panel, each
' section holds one panel per view column, each column one panel per view row, and each row one
' column per cell holding a control or a report viewer. The same type also serves as a stacking
' container, where AddComponent and AddSpacer append columns or rows depending on IsHorizontal.
' Panels carry an Id copied from their view item, which FindPanelById later searches for. Rows
' holding stretchy manually resized controls are wired to Control_Resized so those controls can
' re-measure.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Namespace Layout.Panels
Public Class LayoutPanel : Inherits TableLayoutPanel


    ''' <summary>
    ''' Set by AddPanel from the view item's Id when that is not empty; FindPanelById matches on it.
    ''' </summary>
    Public Property Id As String

    Private _isDisposed As Boolean = False
    Public ReadOnly Property ActiveControl As Control
        Get
            ' Walks three levels down ActiveControl from the current form; if any level is not a
            ' container control, or is Nothing, the cast or member access throws and the form's
            ' own ActiveControl is returned instead.
            Try
                Return CType(CType(CType(Base.App.MainForm.CurrentForm, ContainerControl).ActiveControl, ContainerControl).ActiveControl, ContainerControl).ActiveControl
            Catch
                Return CType(Base.App.MainForm.CurrentForm, ContainerControl).ActiveControl
            End Try
        End Get
    End Property
    Public Sub New()
        Me.Padding = New Padding(0)
        Me.Margin = New Padding(0)
        Me.TabStop = False
        Me.DoubleBuffered = True
        Me.AutoScroll = False
        Me.Dock = DockStyle.Fill
        Me.AutoSize = False
        Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink

        ' User painting inside WM_PAINT with optimized double buffering cuts flicker in nested
        ' grids; ResizeRedraw repaints the whole panel on every resize.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub
    Public Sub New(tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip, Optional padding As Nullable(Of Padding) = Nothing)
        Me.New()
        Me.ColumnCount = 1
        Me.RowCount = 1

        If padding.HasValue Then
            Me.Padding = padding.Value
        End If

        ' A single-cell panel that only hosts the tab strip's dock control.
        Me.Controls.Add(tabs.TabDock)
    End Sub
    Public Sub New(ViewSections As List(Of ViewSection), Optional padding As Nullable(Of Padding) = Nothing)
        Me.New()
        Me.ColumnCount = 1
        Me.RowCount = ViewSections.Count - 1

        If padding.HasValue Then
            Me.Padding = padding.Value
        End If

        ' Each level creates child panels through AddPanel, which also adds a size style to the
        ' parent for every child.
        For si = 0 To ViewSections.Count - 1
            Dim viewSection = ViewSections(si)
            ' A section panel has one row and as many columns as the section has view columns.
            Dim sectionPanel As LayoutPanel = AddPanel(viewSection, Me, si, 0, 1, viewSection.ViewColumns.Count)

            For ci = 0 To viewSection.ViewColumns.Count - 1
                Dim viewColumn = viewSection.ViewColumns(ci)
                Dim columnPanel As LayoutPanel = AddPanel(viewColumn, sectionPanel, 0, ci, viewColumn.ViewRows.Count + 1, 1)

                For ri = 0 To viewColumn.ViewRows.Count - 1
                    Dim viewRow = viewColumn.ViewRows(ri)
                    ' A row with no cells still gets one column: three cells give three columns,
                    ' none gives one.
                    Dim rowPanel As LayoutPanel = AddPanel(viewRow, columnPanel, ri, 0, 1, If(viewRow.ViewCells.Count = 0, 1, viewRow.ViewCells.Count))

                    For cc = 0 To viewRow.ViewCells.Count - 1
                        Dim cell = viewRow.ViewCells(cc)
                        ' Each cell adds its own column style in cell order, so cell widths follow
                        ' the view's size types (absolute, percent or auto).
                        rowPanel.ColumnStyles.Add(New ColumnStyle(cell.WidthSizeType, cell.Width))

                        If cell.Control IsNot Nothing Then

                            'Set padding on cell
                            If cell.Padding.HasValue Then
                                cell.Control.Padding = cell.Padding.Value
                            End If
                            'Add to grid
                            rowPanel.Controls.Add(cell.Control, cc, 1)

                            'Set height if manual resize is used
                            If TypeOf cell.Control Is BaseControl AndAlso CType(cell.Control, BaseControl).IsStretchy Then
                                If TypeOf cell.Control Is IManualResize Then
                                    ' Removing before adding keeps one subscription per row panel
                                    ' even when several cells in the row are manually resizable.
                                    RemoveHandler rowPanel.Resize, AddressOf Control_Resized
                                    AddHandler rowPanel.Resize, AddressOf Control_Resized
                                End If

                                'If the row has as fixed height then we enforce it on the control
                                If viewRow.HeightSizeType = SizeType.Absolute Then
                                    ' Only stretchy controls are forced to an absolute row height;
                                    ' other controls keep their own height.
                                    cell.Control.Height = viewRow.Height
                                End If
                            End If

                        ElseIf cell.Report IsNot Nothing Then
                            ' A cell with a report but no control gets a report viewer built
                            ' around a ReportHelper; a cell with neither stays empty, though its
                            ' column style was still added.
                            rowPanel.Controls.Add(New Controls.ReportViewers.ReportViewer(New Reporting.Helpers.ReportHelper(cell.Report)).Control, cc, 1)
                        End If
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search that checks the root before its children and returns the first match,
    ''' descending through every control, not only LayoutPanels.
    ''' </summary>
    Public Function FindPanelById(id As String, Optional rootControl As Control = Nothing) As LayoutPanel
        If rootControl Is Nothing Then
            rootControl = Me
        End If

        ' VB compares Nothing equal to an empty string, so a Nothing id also returns Nothing and
        ' never matches panels whose Id was never set.
        If id = String.Empty Then
            Return Nothing
        ElseIf TypeOf rootControl Is LayoutPanel AndAlso CType(rootControl, LayoutPanel).Id = id Then
            Return CType(rootControl, LayoutPanel)
        End If

        For Each childControl As Control In rootControl.Controls
            Dim result = FindPanelById(id, childControl)
            If result IsNot Nothing Then
                Return result
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Only direct children are checked; scrolled ones return to their top-left corner, deeper
    ''' panels are untouched.
    ''' </summary>
    Public Sub ResetScrollbars()
        For Each childControl As Control In Me.Controls
            Dim childPanel = TryCast(childControl, ScrollableControl)
            If childPanel IsNot Nothing AndAlso childPanel.AutoScroll Then
                childPanel.AutoScrollPosition = New Drawing.Point(0, 0)
            End If
        Next
    End Sub
    Private Sub Control_Resized(sender As Object, e As EventArgs)
        ' When a panel is resized, the first manually resized control in it adjusts itself
        For Each childControl In CType(sender, TableLayoutPanel).Controls
            If TypeOf childControl Is IManualResize Then
                ' Only the first IManualResize child is told, even if the row holds more than one.
                CType(childControl, IManualResize).Resized()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one column style and one row style to the parent for each child, whatever cell the
    ''' child lands in, then copies the item's optional colours, padding and Id and places the child
    ''' at the given column and row.
    ''' </summary>
    Private Function AddPanel(viewItem As BaseViewItem, parentViewPanel As LayoutPanel, Optional parentRowIndex As Nullable(Of Integer) = 0, Optional parentColumnIndex As Nullable(Of Integer) = 0, Optional panelRowCount As Nullable(Of Integer) = 1, Optional panelColumnCount As Nullable(Of Integer) = 1) As LayoutPanel

        parentViewPanel.ColumnStyles.Add(New ColumnStyle(viewItem.WidthSizeType, viewItem.Width))
        parentViewPanel.RowStyles.Add(New RowStyle(viewItem.HeightSizeType, viewItem.Height))

        Dim newPanel As New LayoutPanel With {
            .RowCount = panelRowCount,
            .ColumnCount = panelColumnCount,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        }

        If viewItem.ForeColor.HasValue Then
            newPanel.ForeColor = viewItem.ForeColor.Value
        End If
        If viewItem.BackColor.HasValue Then
            newPanel.BackColor = viewItem.BackColor.Value
        End If
        If viewItem.Padding.HasValue Then
            newPanel.Padding = viewItem.Padding.Value
        End If
        If viewItem.Id <> "" Then
            newPanel.Id = viewItem.Id
        End If

        parentViewPanel.Controls.Add(newPanel, parentColumnIndex, parentRowIndex)
        Return newPanel

    End Function
#Region "Components"
    ''' <summary>
    ''' The components API (AddComponent, AddSpacer) places each new component beside the last one
    ''' when True, otherwise below it.
    ''' </summary>
    Public Property IsHorizontal As Boolean
    Public Property HasBorder As Boolean
        Get
            Return Me.CellBorderStyle <> TableLayoutPanelCellBorderStyle.None
        End Get
        Set(value As Boolean)
            ' Any border style other than None reads back as True, but True always writes Single.
            Me.CellBorderStyle = If(value, TableLayoutPanelCellBorderStyle.Single, TableLayoutPanelCellBorderStyle.None)
        End Set
    End Property
    ''' <summary>A dialog's button footer: it keeps to the bottom of its cell.</summary>
    Public Property IsDialogFooter As Boolean
        Get
            Return Me.Dock = DockStyle.Bottom
        End Get
        Set(value As Boolean)
            ' Clearing the flag returns to Fill, the constructor's default docking.
            Me.Dock = If(value, DockStyle.Bottom, DockStyle.Fill)
        End Set
    End Property
    ''' <summary>
    ''' Adds a component after the last one. A component that resizes along the panel's direction
    ''' takes the space left; the others keep their own size.
    ''' </summary>
    Public Sub AddComponent(component As Control, anchorAction As BaseControl.AnchorActions, Optional scaleAction As BaseControl.ScaleActions? = Nothing)
        ' Anchor_To_Container_Horizontally also counts as a horizontal resize, so in a horizontal
        ' panel it gets a percent column.
        Dim isResizeVertical As Boolean = anchorAction = BaseControl.AnchorActions.Anchor_To_Container_And_Resize OrElse anchorAction = BaseControl.AnchorActions.Anchor_To_Container_And_Resize_Vertical
        Dim isResizeHorizontal As Boolean = anchorAction = BaseControl.AnchorActions.Anchor_To_Container_And_Resize OrElse anchorAction = BaseControl.AnchorActions.Anchor_To_Container_And_Resize_Horizontal OrElse anchorAction = BaseControl.AnchorActions.Anchor_To_Container_Horizontally
        Select Case anchorAction
            Case BaseControl.AnchorActions.Anchor_To_Container_And_Resize, BaseControl.AnchorActions.Anchor_To_Container_And_Resize_Vertical
                component.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Case BaseControl.AnchorActions.Anchor_To_Container_And_Resize_Horizontal, BaseControl.AnchorActions.Anchor_To_Container_Horizontally
                component.Anchor = AnchorStyles.Left Or AnchorStyles.Right
            Case BaseControl.AnchorActions.Centre_To_Container_Vertically
                component.Anchor = AnchorStyles.Left
            Case BaseControl.AnchorActions.Right_To_Container, BaseControl.AnchorActions.Right_To_Left_Of_Component
                component.Anchor = AnchorStyles.Right
        End Select
        If scaleAction.HasValue AndAlso scaleAction.Value = BaseControl.ScaleActions.Scale_To_Fit Then
            ' Docking to fill the cell overrides whatever anchor was set above.
            component.Dock = DockStyle.Fill
        End If
        ' Example: in a vertical panel a label gets an AutoSize row and a resizing grid a Percent
        ' 100 row that takes the height the label leaves; two such rows share it equally.
        If IsHorizontal Then
            AddSlot(If(isResizeHorizontal, New ColumnStyle(SizeType.Percent, 100), New ColumnStyle(SizeType.AutoSize)), Nothing)
        Else
            AddSlot(Nothing, If(isResizeVertical, New RowStyle(SizeType.Percent, 100), New RowStyle(SizeType.AutoSize)))
        End If
        ' The slot just added is always the last column and last row, so the component lands in
        ' it.
        Me.Controls.Add(component, Me.ColumnCount - 1, Me.RowCount - 1)
    End Sub
    ''' <summary>Adds a fixed gap after the last component.</summary>
    Public Sub AddSpacer(size As Integer)
        ' The gap is a style with no control, so the next component goes after it.
        If IsHorizontal Then
            AddSlot(New ColumnStyle(SizeType.Absolute, size), Nothing)
        Else
            AddSlot(Nothing, New RowStyle(SizeType.Absolute, size))
        End If
    End Sub
    ''' <summary>Adds one column (or row) with the given style after the last one.</summary>
    Private Sub AddSlot(columnStyle As ColumnStyle, rowStyle As RowStyle)
        ' A fresh panel has zero rows or columns; the first style fills that first slot and only
        ' later styles add one, so three vertical calls give RowCount 3 with three row styles.
        If Me.RowCount = 0 Then Me.RowCount = 1
        If Me.ColumnCount = 0 Then Me.ColumnCount = 1
        If columnStyle IsNot Nothing Then
            If Me.ColumnStyles.Count > 0 Then Me.ColumnCount += 1
            Me.ColumnStyles.Add(columnStyle)
        Else
            If Me.RowStyles.Count > 0 Then Me.RowCount += 1
            Me.RowStyles.Add(rowStyle)
        End If
    End Sub
#End Region
End Class
End Namespace
