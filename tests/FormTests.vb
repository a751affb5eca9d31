''' <summary>
''' The form as the program starts it, driven through its menus.
''' </summary>
Public Class FormTests
    <Fact>
    Public Sub StartBuildsGameAndSkinMenus()
        ' Using disposes the form even when an assertion fails.
        Using form As New frmBubble
            form.Show()
            Assert.Equal("BelbeNo's Bubble Crusher - v0.1", form.Text)
            ' The first top menu lists the game types, and at start only SuperShift is checked.
            Dim games = form.Menu.MenuItems(0).MenuItems
            Assert.Equal({"SuperShift", "Shift", "Continuous"}, games.Cast(Of System.Windows.Forms.MenuItem).Select(Function(m) m.Text))
            Assert.Equal({True, False, False}, games.Cast(Of System.Windows.Forms.MenuItem).Select(Function(m) m.Checked))
            ' The skins sit under the first item of the second top menu, in skin-number order, so
            ' Atom is skin 2.
            Dim skins = form.Menu.MenuItems(1).MenuItems(0).MenuItems
            Assert.Equal({"Bubble", "SmileyBubble", "Atom", "Schlapa.Net Sun"}, skins.Cast(Of System.Windows.Forms.MenuItem).Select(Function(m) m.Text))
        End Using
    End Sub

    <Fact>
    Public Sub NewGameShiftMovesTheCheckMark()
        Using form As New frmBubble
            form.Show()
            Dim games = form.Menu.MenuItems(0).MenuItems
            games(1).PerformClick()
            Assert.Equal({False, True, False}, games.Cast(Of System.Windows.Forms.MenuItem).Select(Function(m) m.Checked))
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheForm()
        Dim form As New frmBubble
        form.Show()
        ' The sixth item of the second menu is Exit. Closing a shown modeless form disposes it, so
        ' no Using is needed.
        form.Menu.MenuItems(1).MenuItems(5).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
