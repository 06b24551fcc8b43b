''' <summary>
''' Checks that starting the shared program shows a visible MDI main window whose menu strip begins
''' with the five expected menus.
''' </summary>
<Collection("Program")>
Public Class MainWindowTests
    Public Sub New()
        ' Start returns at once after its first call, so every test shares one running program.
        Program.Start()
    End Sub

    <Fact>
    Public Sub StartOpensTheMainWindowWithItsMenus()
        Dim menus As List(Of String) = Ui(Function() main.MenuStrip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToList())
        Assert.True(Ui(Function() main.IsMdiContainer AndAlso main.Visible))
        Assert.Equal({"&File", "&Engine", "Diagnostics", "&Tuning", "&Display"}, menus.Take(5).ToArray())
    End Sub
End Class
