' The rules and error paths that the jobs rest on.
Public Class RuleTests

    Private Shared Function Listed(ByVal f As frmArchive) As String()
        ' The ids are read from each item's Tag and sorted, so the result does not depend on the
        ' list's sort order.
        Return f.lvFldsDocs.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, IDLocation).ID).OrderBy(Function(v) v).ToArray
    End Function

    Private Shared Sub Choose(ByVal cb As ComboBox, ByVal Value As String)
        ' Picks an item by its Value, not by the text it shows.
        cb.SelectedItem = cb.Items.Cast(Of ListItem).First(Function(i) i.Value = Value)
    End Sub

    ''' <summary>
    ''' Each call opens the filter again with tbbL, starting from a fresh window, and compares the
    ''' ascending ids. An empty Expected means no folder is listed.
    ''' </summary>
    Private Shared Sub Filter(ByVal f As frmArchive, ByVal Setup As Action(Of frmFilter), ByVal ParamArray Expected As String())
        UI.Expect(Of frmFilter)(Sub(d)
                                    Setup(d)
                                    d.btnOK.PerformClick()
                                End Sub)
        UI.Click(f.tbMain, f.tbbL)
        Assert.Equal(Expected, Listed(f))
    End Sub

    <Fact>
    Public Sub Filter_EachCriterionNarrowsTheFolderList()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            ' Site S1 gives F1, and the inactive flag gives F2.
            Filter(f, Sub(d) Choose(d.cbSite, "S1"), "F1")
            Filter(f, Sub(d) d.rbInactive.Checked = True, "F2")
            Filter(f, Sub(d) d.rbActive.Checked = True, "F1")
            ' Created after 1/1/2021 gives F2 (2022), and before it gives F1 (2020).
            Filter(f, Sub(d) d.tbAfter.Text = "1/1/2021", "F2")
            Filter(f, Sub(d) d.tbBefore.Text = "1/1/2021", "F1")
            ' An unreadable date puts no limit on the list, so both folders stay.
            Filter(f, Sub(d) d.tbBefore.Text = "soon", "F1", "F2")
            ' "p-1" matches P-100, so the ID criterion ignores case and matches the start of the
            ' id; "brown" likewise finds Brown Anna.
            Filter(f, Sub(d) d.tbID.Text = "p-1", "F1")
            Filter(f, Sub(d) d.tbName.Text = "brown", "F2")
            Filter(f, Sub(d) Choose(d.cbStatus, "CLOSED"), "F2")
            ' Criteria combine: S1 belongs to F1 and "brown" to F2, so nothing is listed.
            Filter(f, Sub(d)
                          Choose(d.cbSite, "S1")
                          d.tbName.Text = "brown"
                      End Sub)
            ' cbAll overrides the name, so both folders are listed.
            Filter(f, Sub(d)
                          d.tbName.Text = "brown"
                          d.cbAll.Checked = True
                      End Sub, "F1", "F2")
            ' A cancelled filter leaves the list empty.
            UI.Expect(Of frmFilter)(Sub(d) d.btnCancel.PerformClick())
            UI.Click(f.tbMain, f.tbbL)
            Assert.Empty(Listed(f))
            UI.Finish()
        End Using
    End Sub

    <Fact>
    Public Sub FolderList_SortsByAColumn_AndSelectsAllWithCtrlA()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            UI.Expect(Of frmFilter)(Sub(d) d.btnOK.PerformClick())
            UI.Click(f.tbMain, f.tbbArchive)
            ' The first click on column 0 sorts the names ascending (Brown before Smith), and the
            ' second click reverses the order.
            UI.Raise(f.lvFldsDocs, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal("Brown Anna", f.lvFldsDocs.Items(0).Text)
            UI.Raise(f.lvFldsDocs, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal("Smith John", f.lvFldsDocs.Items(0).Text)
            ' Ctrl+A selects both folders and enables OK.
            UI.Raise(f.lvFldsDocs, "OnKeyUp", New KeyEventArgs(Keys.Control Or Keys.A))
            Assert.Equal(2, f.lvFldsDocs.SelectedItems.Count)
            Assert.True(f.btnOK.Enabled)
            UI.Finish()
        End Using
    End Sub

    <Fact>
    Public Sub Warning_RefusesTooSmallMediaTooLittleSpaceAndAnExistingArchive()
        Using h As New Host
            Using File As IO.FileStream = IO.File.OpenWrite(h.Docs & "F1DIR/letter.pdf")
                ' A 700 MB letter makes F1 too large for the size at index 1 but not for the one
                ' at index 2.
                File.SetLength(700L * 1024 * 1024)
            End Using
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            ' Archiving F2 as "Old" first leaves an existing volume to point the warning at.
            JobTests.Archive(h, f, "Old", "F2")
            UI.Expect(Of frmFilter)(Sub(d) d.btnOK.PerformClick())
            UI.Click(f.tbMain, f.tbbL)
            f.lvFldsDocs.Items("F1").Selected = True
            UI.Expect(Of frmWarning)(Sub(w)
                                         w.tbName.Text = "Big"
                                         w.cbArchiveSize.SelectedIndex = 1
                                         Assert.False(w.btnOK.Enabled)
                                         Assert.StartsWith("Some documents is larger than selected media", w.lblMsg.Text)
                                         w.cbArchiveSize.SelectedIndex = 2
                                         Assert.True(w.btnOK.Enabled)
                                         ' Pointing the target at the existing volume brings a
                                         ' message and then the warning again, where Cancel ends
                                         ' the attempt.
                                         w.tbPath.Text = JobTests.Volume(h, "Old")
                                         w.btnOK.PerformClick()
                                     End Sub)
            UI.ExpectMessage()
            UI.Expect(Of frmWarning)(Sub(w) w.btnCancel.PerformClick())
            f.btnOK.PerformClick()
            Assert.Equal("You cannot add new folders to existing archive", UI.Messages.Last)
            ' The size column is overwritten so that the selection looks larger than the free
            ' space where h.Dir lies.
            f.lvFldsDocs.Items("F1").SubItems(5).Text = "9999999MB"
            UI.Expect(Of frmWarning)(Sub(w)
                                         w.fLocation = h.Dir
                                         Assert.False(w.btnOK.Visible)
                                         Assert.StartsWith("Not enough of space", w.lblMsg.Text)
                                         w.btnCancel.PerformClick()
                                     End Sub)
            f.btnOK.PerformClick()
            UI.Finish()
            ' After both refusals F1 is still in the host.
            Assert.Contains("F1", Host.Rows(h.Db, "select * from FOLDER", "FLD_ID"))
        End Using
    End Sub

    <Fact>
    Public Sub Archive_StopsOnADocumentThatNoEmptyVolumeHolds()
        Using h As New Host
            ' A whole CD: frmWarning takes it, but a volume's own tables leave it too little room.
            Using File As IO.FileStream = IO.File.OpenWrite(h.Docs & "F1DIR/letter.pdf")
                ' 629145600 bytes is 600 × 1048576.
                File.SetLength(629145600)
            End Using
            ' Dest already exists, so Archive's question about creating it does not come up.
            IO.Directory.CreateDirectory(h.Dest)
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            UI.Expect(Of frmFilter)(Sub(d) d.btnOK.PerformClick())
            UI.Click(f.tbMain, f.tbbArchive)
            f.lvFldsDocs.Items("F1").Selected = True
            UI.Expect(Of frmWarning)(Sub(w)
                                         w.tbName.Text = "Cd"
                                         w.cbArchiveSize.SelectedIndex = 1
                                         w.tbPath.Text = h.Dest
                                         w.btnOK.PerformClick()
                                     End Sub)
            Dim Log As String = JobTests.Confirm(f)
            UI.Finish()
            Assert.Contains("Error: Document PDF of F1 does not fit an empty volume", Log)
            ' The archive's first subfolder ends up holding two subfolders.
            Assert.Equal(2, IO.Directory.GetDirectories(IO.Directory.GetDirectories(h.Dest & "/Cd")(0)).Length)
            ' F1 stays in the host after the error.
            Assert.Contains("F1", Host.Rows(h.Db, "select * from FOLDER", "FLD_ID"))
        End Using
    End Sub

    <Fact>
    Public Sub Search_ChecksEachValueByItsFieldType()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            UI.Click(f.tbMain, f.tbbA)
            Dim s As SearchForm = Application.OpenForms.OfType(Of SearchForm).Single
            Search.Table(s, "Medications")
            ' Each check is expected to give one message: "abc" is no number for Dose, and "soon"
            ' is no date for Given.
            UI.ExpectMessage()
            Search.Condition(s, 0, "Dose", "More", "abc")
            UI.ExpectMessage()
            ' "1-1" is typed into the value box, and Leave runs the check on it, which it passes
            ' without a message.
            s.tbValue.Text = "1-1"
            Search.Leave(s)
            Search.Condition(s, 1, "Given", "Less", "soon")
            ' Exactly two messages, in order, confirm that "1-1" passed the check.
            Assert.Equal({"Wrong type the value must be Numeric", "Wrong type the value must be Date"}, UI.Messages)
            ' "1-1" passed the check, but it is no number: Search says so.
            UI.ExpectMessage()
            s.btnSearch.PerformClick()
            Assert.Contains("1-1", UI.Messages.Last)
            UI.Finish()
        End Using
    End Sub

    <Fact>
    Public Sub RestoreLog_ListsFoldersPerVolume_AndMarksAMovedVolume()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            JobTests.Archive(h, f, "First", "F1")
            JobTests.Archive(h, f, "Second", "F2")
            ' Moving First's volume and deleting its log file leaves ARCVOL pointing at two places
            ' that no longer exist.
            Dim Moved As String = h.Dir & "/moved"
            IO.Directory.Move(JobTests.Volume(h, "First"), Moved)
            IO.File.Delete(h.Docs & "logs/" & Host.Rows(h.Db, "select * from ARCVOL where DESCRIPT='First'", "LOGPATH").Single)
            UI.Click(f.tbMain, f.tbbRestore)
            UI.Click(f.tbMain, f.tbbLog)
            f.tvVols.SelectedNode = f.tvVols.Nodes(0)
            ' The "All" node lists both folders, one from each volume.
            Assert.Equal(2, f.lvFldsDocs.Items.Count)
            Dim First As TreeNode = f.tvVols.Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith("First"))
            ' Child nodes 2 and 3 of the First volume are shown in red.
            Assert.Equal(Color.Red, First.Nodes(2).ForeColor)
            Assert.Equal(Color.Red, First.Nodes(3).ForeColor)
            f.tvVols.SelectedNode = First
            Assert.Equal({"F1"}, Listed(f))
            f.lvFldsDocs.Items(0).Selected = True
            JobTests.Restore(f, Moved)
            UI.Finish()
            ' Only F1 is back; F2 stays in the Second volume.
            Assert.Equal({"F1"}, Host.Rows(h.Db, "select * from FOLDER", "FLD_ID"))
            Assert.Equal("image F1", IO.File.ReadAllText(h.Docs & "F1DIR/scan.jpg"))
        End Using
    End Sub

    <Fact>
    Public Sub Restore_SkipsAFolderAlreadyPresent_AndRefusesAVolumeThatIsNotAnArchive()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            JobTests.Archive(h, f, "Yearly", "F1")
            ' F1 is put back by hand before the restore, so the restore finds it already present.
            h.Add("FOLDER", "FLD_ID", "F1", "DESCRIPT", "Smith John", "VISIBLE_ID", "P-100", "LOCATION", "F1DIR")
            UI.Click(f.tbMain, f.tbbRestore)
            UI.Click(f.tbMain, f.tbbLog)
            f.tvVols.SelectedNode = f.tvVols.Nodes(1)
            f.lvFldsDocs.Items(0).Selected = True
            Dim Log As String = JobTests.Restore(f)
            Assert.Contains("Folder: ID# (P-100) Exists, Skipped", Log)
            Assert.Equal({"F1", "F2"}, Host.Rows(h.Db, "select * from FOLDER", "FLD_ID").OrderBy(Function(v) v))
            ' Still eight documents, not sixteen, since the folder was skipped.
            Assert.Equal(8, Host.Rows(h.Db, "select * from XDOC where FLD_ID='F1'", "DOC_ID").Count)

            ' Without volinfo.dbf the volume is no longer taken as an archive, and the restore
            ' stops with a message.
            IO.File.Delete(JobTests.Volume(h, "Yearly") & "volinfo.dbf")
            UI.Click(f.tbMain, f.tbbRestore)
            UI.Click(f.tbMain, f.tbbLog)
            f.tvVols.SelectedNode = f.tvVols.Nodes(1)
            f.lvFldsDocs.Items(0).Selected = True
            UI.Expect(Of frmFldList)(Sub(d) d.btnOK.PerformClick())
            UI.ExpectMessage()
            f.btnOK.PerformClick()
            Assert.Equal("Folder is empty or partially corrupted", UI.Messages.Last)
            UI.Finish()
        End Using
    End Sub
End Class
