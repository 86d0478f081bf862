Imports spg

Public Class MainWindowTests

    <Fact>
    Sub StartShowsWindowsSecurityWithConnectEnabled()
        ' Shown shows the form and runs DoEvents, so pending Load and layout messages are handled
        ' before the checks.
        Using main = Shown(New frmMain())
            Assert.Equal("Stored Procedure Generator", main.Text)
            ' Windows security is the default, so the user id and password boxes start hidden and
            ' Connect is enabled.
            Assert.Equal("LocalHost", main.txtServer.Text)
            Assert.True(main.rbWindows.Checked)
            Assert.False(main.txtUserId.Visible)
            Assert.False(main.txtPassword.Visible)
            Assert.True(main.pbConnect.Enabled)
            Assert.True(main.MenuItemConnect.Enabled)
        End Using
    End Sub

    <Fact>
    Sub SecurityModeAndConnectRules()
        Using main = Shown(New frmMain())
            ' PerformClick on the radio button checks it and runs its handlers as a user's click
            ' would.
            main.rbSQLServer.PerformClick()
            Assert.True(main.txtUserId.Visible)
            Assert.True(main.txtPassword.Visible)
            ' SQL Server security needs a user id; an empty password is accepted.
            Assert.False(main.pbConnect.Enabled)
            Assert.False(main.MenuItemConnect.Enabled)
            ' Only the user id is set; the empty password already allows a connect.
            main.txtUserId.Text = "sa"
            Assert.True(main.pbConnect.Enabled)
            Assert.True(main.MenuItemConnect.Enabled)

            ' The list is filled and the grid shown by hand, so the next step can prove that
            ' changing the server clears them.
            main.lbDataBases.Items.Add("Shop")
            main.dgTables.Visible = True
            main.txtServer.Text = ""
            Assert.False(main.pbConnect.Enabled)
            Assert.False(main.MenuItemConnect.Enabled)
            Assert.Equal(0, main.lbDataBases.Items.Count)
            Assert.False(main.dgTables.Visible)

            main.txtServer.Text = "LocalHost"
            ' The user id is emptied before switching back, to show that Windows security enables
            ' Connect without one.
            main.txtUserId.Text = ""
            main.rbWindows.PerformClick()
            Assert.False(main.txtUserId.Visible)
            Assert.True(main.pbConnect.Enabled)
        End Using
    End Sub

    <Fact>
    Sub AboutOpensModallyWithTheMainWindowHidden()
        Using main = Shown(New frmMain())
            Dim mainVisibleMeanwhile As Boolean = True
            Dim aboutTitle As String = Nothing
            Dim aboutVersion As String = Nothing
            ' About is expected to open modally, so the reply runs while
            ' MenuItemAbout.PerformClick is still blocked.
            Answer(Function(f) TypeOf f Is frmAbout,
                   Sub(about)
                       mainVisibleMeanwhile = main.Visible
                       aboutTitle = about.Controls("lblTitle").Text
                       aboutVersion = about.Controls("lblVersion").Text
                       CType(about, frmAbout).pbOK.PerformClick()
                   End Sub)
            main.MenuItemAbout.PerformClick()
            Assert.Equal(main.Text, aboutTitle)
            ' The version label is built from the assembly version of the assembly that holds
            ' frmAbout.
            Assert.Equal("Version " & GetType(frmAbout).Assembly.GetName().Version.ToString(), aboutVersion)
            Assert.False(mainVisibleMeanwhile)
            Assert.True(main.Visible)
        End Using
    End Sub
End Class
