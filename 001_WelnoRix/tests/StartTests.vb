<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's start: the main form built from its resources, as My.Application makes it.
''' </summary>
<Collection("StandIns")>
Public Class StartTests

    <Fact>
    Public Sub MainFormShowsEachTabsOwnPanel()
        ' Without a login, the account tab with its login table is what shows first.
        Dim form As WelnoRix.MainForm = StandIns.ShowMainForm()
        Try
            Assert.True(form.pnlAccount.Visible)
            Assert.True(form.tblLogin.Visible)

            ' Each tab button shows its own panel and hides the one shown before.
            form.btnTabDownloads.PerformClick()
            Assert.True(form.pnlDownloads.Visible)
            Assert.False(form.pnlAccount.Visible)
            ' Nobody is logged in, so the premium warning stands in for the list.
            Assert.True(form.pnlDownloadWarning.Visible)
            ' Adding downloads stays disabled until a premium login.
            Assert.False(form.btnAddDownload.Enabled)

            form.btnTabUploads.PerformClick()
            Assert.True(form.pnlUploads.Visible)
            Assert.False(form.pnlDownloads.Visible)

            form.btnTabSettings.PerformClick()
            Assert.True(form.pnlSettings.Visible)
            ' The settings list has five entries, and on opening only the program group is
            ' visible, not the user group.
            Assert.Equal(5, form.lstSettings.Items.Count)
            Assert.True(form.grpProgram.Visible)
            Assert.False(form.grpUser.Visible)
        Finally
            form.CloseImmediately()
        End Try
    End Sub

    <Fact>
    Public Sub TransferListStacksItemsInItsOrder()
        ' The list is used without a form, and its size gives the items room to be laid out.
        ' Default order is newest first, by TransferFileIndex: b (3), c (2), a (1).
        Dim list As New WelnoRix.TransferList
        list.Size = New Drawing.Size(400, 300)
        Dim a As New WelnoRix.TransferListItem With {.Text = "b", .TransferFileIndex = 1, .Bytes = 100, .BytesTransferred = 90, .FileStatus = WelnoRix.TransferFile.FileStatus.Transferring}
        Dim b As New WelnoRix.TransferListItem With {.Text = "a", .TransferFileIndex = 3, .Bytes = 100, .BytesTransferred = 10, .FileStatus = WelnoRix.TransferFile.FileStatus.Transferring}
        Dim c As New WelnoRix.TransferListItem With {.Text = "c", .TransferFileIndex = 2, .Bytes = 100, .BytesTransferred = 100, .FileStatus = WelnoRix.TransferFile.FileStatus.Complete}
        list.Items.Add(a)
        list.Items.Add(b)
        list.Items.Add(c)

        ' Newest first
        Assert.True(b.Top < c.Top AndAlso c.Top < a.Top)
        ' By Name the texts sort "a" (b), "b" (a), "c" (c).
        list.Order = WelnoRix.TransferList.TransferListOrder.Name
        Assert.True(b.Top < a.Top AndAlso a.Top < c.Top)
        ' Higher status first (Transferring before Complete), then the larger share done
        list.Order = WelnoRix.TransferList.TransferListOrder.Progress
        ' In Progress order a (90 of 100) and b (10 of 100) are still transferring, so they come
        ' before the complete c, with a ahead of b.
        Assert.True(a.Top < b.Top AndAlso b.Top < c.Top)

        list.Items.Remove(b)
        ' After b is removed the progress order is a then c, so c moves up to the second slot, one
        ' ItemHeight from the top, and b's control leaves the list.
        Assert.Equal(WelnoRix.TransferListItem.ItemHeight, c.Top)
        Assert.DoesNotContain(b, list.Controls.Cast(Of Control)())
    End Sub

End Class
