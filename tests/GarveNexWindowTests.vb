Imports System.IO
Imports System.Windows.Forms
Imports GarveNex
Imports Xunit

<Collection("CaltaTix")>
Public Class GarveNexWindowTests

    Private Shared Function SettingsPath() As String
        UseAsEntryAssembly()
        Return New CSettings(True).Path
    End Function

    <Fact>
    Public Sub Start_shows_the_install_code_and_keeps_the_settings()
        File.Delete(SettingsPath())
        Dim form As frmMain = OpenGarveNex()
        Assert.Equal(5, form.TabControl1.TabPages.Count)
        Dim code_str As String = form.txtAboutInstallationCode.Text
        Assert.Matches("^[0-9a-f-]{36}$", code_str)
        Assert.Equal(code_str, CQcode.Decode(GetSetting("GarveNex", "state", "A10"), 1))
        Assert.StartsWith(New CAssemblyInfo().Version, form.lblVersion.Text)
        Assert.Empty(form.lstStatus.Items)            ' a working sound device prints nothing
        Assert.Equal(50, form.trkVolume.Value)

        form.txtUrl.Text = "127.0.0.1:8089/live"
        form.trkVolume.Value = 30
        form.Close()
        Assert.True(File.Exists(SettingsPath()))
        form = OpenGarveNex()
        Assert.Equal("127.0.0.1:8089/live", form.txtUrl.Text)
        Assert.Equal(30, form.trkVolume.Value)
        Assert.Equal(code_str, form.txtAboutInstallationCode.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub Favourites_bookmark_folder_rename_delete_save_and_load()
        Dim fav_str As String = Path.ChangeExtension(SettingsPath(), ".fav")
        File.Delete(fav_str)
        Dim form As frmMain = OpenGarveNex()
        Assert.Equal("Favorites", form.treeFavorites.Nodes(0).Text)
        form.TabControl1.SelectedTab = form.TabFavorites

        form.cmdFavNewFolder.PerformClick()
        Dim folder As TreeNode = form.treeFavorites.SelectedNode
        Assert.Same(form.treeFavorites.Nodes(0), folder.Parent)
        form.txtUrl.Text = "bstp://127.0.0.1:8089/live"
        form.cmdFavNewNode.PerformClick()
        Dim bookmark As TreeNode = form.treeFavorites.SelectedNode
        Assert.Same(folder, bookmark.Parent)
        Assert.Equal("http://127.0.0.1:8089/live/index.xml", bookmark.Tag)
        Assert.Equal(2, bookmark.ImageIndex)
        form.cmdFavNewNode.PerformClick()                ' after a bookmark: beside it
        Assert.Same(folder, form.treeFavorites.SelectedNode.Parent)
        form.cmdFavDelNode.PerformClick()
        Assert.Equal(1, folder.Nodes.Count)

        bookmark.BeginEdit()
        bookmark.Text = "My Radio"
        bookmark.EndEdit(False)
        CallPrivate(form, "treeFavorites_AfterLabelEdit", form.treeFavorites, New NodeLabelEditEventArgs(bookmark, "My Radio"))
        CallPrivate(form, "TabFavorites_Leave", form.TabFavorites, EventArgs.Empty)
        Assert.Contains("My Radio", File.ReadAllText(fav_str))
        form.Close()

        form = OpenGarveNex()
        Dim loaded As TreeNode = form.treeFavorites.Nodes(0).Nodes(0).Nodes(0)
        Assert.Equal("My Radio", loaded.Text)
        Assert.Equal("http://127.0.0.1:8089/live/index.xml", loaded.Tag)

        ' a double-click tunes the bookmark
        form.treeFavorites.SelectedNode = loaded
        CallPrivate(form, "treeFavorites_DoubleClick", form.treeFavorites, EventArgs.Empty)
        Assert.Equal("http://127.0.0.1:8089/live/index.xml", form.txtUrl.Text)
        Assert.Contains(form.lstStatus.Items.Cast(Of Object), Function(i) i.ToString.Contains("connecting (127.0.0.1:8089)"))
        form.Close()

        File.WriteAllText(fav_str, "not xml")                ' an unreadable file gives a fresh root
        form = OpenGarveNex()
        Assert.Equal(1, form.treeFavorites.Nodes.Count)
        Assert.Equal(0, form.treeFavorites.Nodes(0).Nodes.Count)
        form.Close()
    End Sub

    <Fact>
    Public Sub Security_fields_are_kept_and_cleared()
        Dim form As frmMain = OpenGarveNex()
        form.txtSessionKey.Text = "s3cret"
        form.txtHttpUser.Text = "alice"
        form.txtHttpPassword.Text = "pw"
        form.Close()
        form = OpenGarveNex()
        Assert.Equal("s3cret", form.txtSessionKey.Text)
        Assert.Equal("alice", form.txtHttpUser.Text)
        Assert.Equal("pw", form.txtHttpPassword.Text)
        form.TabControl1.SelectedTab = form.tabSecurity
        form.cmdSecurityClear.PerformClick()
        Assert.Equal("", form.txtSessionKey.Text & form.txtHttpUser.Text & form.txtHttpPassword.Text)
        form.Close()
    End Sub

End Class
