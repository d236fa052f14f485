Imports TELRAREL.Main
Imports Xunit

''' <summary>
''' A menu option named Entity_Mode opens TELRAREL.Main.Screens.Entity.Mode.Configuration.
''' </summary>
Public Class MenuOptionTests
    <Fact>
    Public Sub GetScreenConfigurationType_SplitsAtTheLastUnderscore()
        Assert.Same(GetType(Screens.Login_TwoFactor.Editor.Configuration), MainForm.GetScreenConfigurationType("Login_TwoFactor_Editor"))
    End Sub

    <Theory>
    <InlineData("About_Editor")>
    <InlineData("RefreshCache")>
    <InlineData("Login_TwoFactor_")>
    Public Sub GetScreenConfigurationType_IsNothingWithoutAScreen(optionName As String)
        Assert.Null(MainForm.GetScreenConfigurationType(optionName))
    End Sub
End Class
