''' <summary>
''' Starts the main form and checks its startup layout: the window title, the four top-level menus
''' with access-key ampersands removed, the three tab pages, a visible graph panel and four
''' clip-list columns. The form is closed even when an assertion fails.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub StartsWithProductTitleMenusTabsAndGraph()
        Dim f As main_form = StartMainForm()
        Try
            Assert.Equal("Zalratix Viewer", f.Text)
            Dim menus = f.Menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text.Replace("&", "")).ToArray()
            Assert.Equal({"File", "Edit", "View", "Help"}, menus)
            Dim tabs As TabControl = f.TabControl1
            Assert.Equal({"Video", "Sensor", "Config"}, tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray())
            Assert.True(f.graph_panel.Visible)
            Assert.Equal(4, f.lstFiles.Columns.Count)
        Finally
            f.Close()
        End Try
    End Sub

End Class
