Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Xunit

Namespace Framework
    ''' <summary>
    ''' Client Details' and All Projects' Add Project open the saved project with
    ''' "New SpawnParameters With {.ProjectID = .ProjectID}", which reads the new object.
    ''' </summary>
    Public Class SpawnAfterDialogTests
        Private Class TestMainForm : Inherits MainFormBase
        End Class
        Private Class EditorFields
            Public Property ProjectID As Integer?
        End Class
        Private Class DetailsSpawn : Implements ISpawnParameters
            Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Private _projectID As Integer?
            Public Property ProjectID As Integer?
                Get
                    Return _projectID
                End Get
                Set(value As Integer?)
                    _projectID = value
                    If value.HasValue Then HasSpawnCallValue = True
                End Set
            End Property
        End Class
        ''' <summary>A dialog that saves project 7, and the details screen that shows what it is given.</summary>
        Private Class TestScreen : Inherits Configuration
            Public Shared Opened As New List(Of Integer?)
            Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
                If spawnParameters Is Nothing Then _fields = New EditorFields With {.ProjectID = 7} Else Opened.Add(CType(spawnParameters, DetailsSpawn).ProjectID)
            End Sub
            Public Overrides Function GetScreenView() As LayoutPanel
                Return New LayoutPanel(New List(Of ViewSection) From {New ViewSection})
            End Function
            Public Overrides Sub PostShowScreen()
                If DialogForm IsNot Nothing Then DialogForm.DialogResult = DialogResult.OK
            End Sub
        End Class

        <Fact>
        Public Sub SavedProjectOpensAfterTheEditorDialog()
            If App.MainForm Is Nothing Then App.MainForm = New TestMainForm
            TestScreen.Opened.Clear()
            Dim result = App.MainForm.OpenDialog(GetType(TestScreen), Nothing)
            With DirectCast(result.Fields, EditorFields)
                App.MainForm.OpenScreen(GetType(TestScreen), New DetailsSpawn With {.ProjectID = .ProjectID}, False)
            End With
            ' Without a confirmed dialog just before, an empty spawn stays empty.
            App.MainForm.OpenScreen(GetType(TestScreen), New DetailsSpawn, True)
            Assert.Equal(New Integer?() {7, Nothing}, TestScreen.Opened)
            For Each window In App.MainForm.ScreenDock.Screens
                App.MainForm.CloseScreen(window.Configuration)
            Next
        End Sub
    End Class
End Namespace
