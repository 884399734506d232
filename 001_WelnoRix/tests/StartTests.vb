<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's start: the main form built from its resources, as My.Application makes it.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainFormShowsEachTabsOwnPanel()
        Dim form As WelnoRix.MainForm = WelnoRix.My.MyProject.Forms.MainForm
        form.Show()
        Try
            Assert.True(form.pnlAccount.Visible)
            Assert.True(form.tblLogin.Visible)

            form.btnTabDownloads.PerformClick()
            Assert.True(form.pnlDownloads.Visible)
            Assert.False(form.pnlAccount.Visible)
            ' Nobody is logged in, so the premium warning stands in for the list.
            Assert.True(form.pnlDownloadWarning.Visible)
            Assert.False(form.btnAddDownload.Enabled)

            form.btnTabUploads.PerformClick()
            Assert.True(form.pnlUploads.Visible)
            Assert.False(form.pnlDownloads.Visible)

            form.btnTabSettings.PerformClick()
            Assert.True(form.pnlSettings.Visible)
            Assert.Equal(5, form.lstSettings.Items.Count)
            Assert.True(form.grpProgram.Visible)
            Assert.False(form.grpUser.Visible)
        Finally
            form.CloseImmediately()
        End Try
    End Sub

End Class
