Imports System.Reflection
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' A section editor's list after a row is saved from its child editor, as the Alimony Paid editor
''' joins them: it keeps its section and list cache items (SCREENDATA, Grid_DATA) and, on the
''' refresh after the child closes, reloads each that IsValid no longer holds. The child's save
''' expires the data layer's caches, so both must reload, and the reloaded section must say it has
''' rows (it shows its grid only then).
''' </summary>
Public Class ListRefreshTests

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    ''' <summary>The editor's own cache module (Friend in the program), by its name.</summary>
    Private Shared Function ScreenModule(name As String) As Type
        Return GetType(TELRAREL.Main.MainForm).Assembly.GetType("TELRAREL.Main.Screens.TaxReturn_AlimonyPaid.Editor." & name, True)
    End Function

    Private Shared Function Hold(name As String, item As CacheItem) As Func(Of Boolean)
        Dim m = ScreenModule(name)
        m.GetProperty("CacheItem", BindingFlags.Public Or BindingFlags.Static).SetValue(Nothing, item)
        Return Function() CBool(m.GetMethod("IsValid", BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, Nothing))
    End Function

    <Fact>
    Public Sub AlimonyPaid_RowSavedFromTheChildEditorReloadsTheSectionAndItsList()
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "LR" & New Random().Next(1, 99999), Nothing, "Lena", True, "Refresh", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Dim taxReturnID = CInt(taxReturn.ReturnValue)

        ' As the editor opens: the section and its (empty) list.
        Dim sectionValid = Hold("SCREENDATA", DataLayer().TaxReturn_AlimonyPaid.Get(taxReturnID))
        Dim listValid = Hold("Grid_DATA", DataLayer().TaxAlimony_PaidList.Get(taxReturnID))
        Assert.True(sectionValid())
        Assert.True(listValid())

        ' As the child editor saves (USD, Taxpayer).
        Dim saved = DataLayer().TaxAlimony_Paid.Save(Nothing, taxReturnID, 1, 1, 1000D, #2023-11-28#, "123456789", Nothing, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        Assert.False(sectionValid())
        Assert.False(listValid())
        Dim section = DataLayer().TaxReturn_AlimonyPaid.Get(taxReturnID)
        Assert.True(section.GetSingleValue(Of Boolean)(Silos.TaxReturn_AlimonyPaid.Fields.HASTAXALIMONY_PAID))
        Dim list = DataLayer().TaxAlimony_PaidList.Get(taxReturnID)
        Assert.Equal(CInt(saved.ReturnValue), list.GetSingleValue(Of Integer?)(Silos.TaxAlimony_PaidList.Fields.TAXALIMONYID))
    End Sub

End Class
