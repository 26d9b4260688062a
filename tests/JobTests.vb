Imports Microsoft.Win32

' One test a job, each run through the program's own windows as a user would.
Public Class JobTests

    ''' <summary>
    ''' Archives the folders with these ids under the archive name Name, answering every window,
    ''' and gives the text of the log that was shown.
    ''' </summary>
    Friend Shared Function Archive(ByVal h As Host, ByVal f As frmArchive, ByVal Name As String, ByVal ParamArray Ids As String()) As String
        ' The filter has to be answered before tbbArchive is clicked. cbAll lists every folder, so
        ' any id can be selected below.
        UI.Expect(Of frmFilter)(Sub(d)
                                    d.cbAll.Checked = True
                                    d.btnOK.PerformClick()
                                End Sub)
        UI.Click(f.tbMain, f.tbbArchive)
        For Each Id As String In Ids
            ' Items are keyed by folder id, so Items("F1") is the row for folder F1.
            f.lvFldsDocs.Items(Id).Selected = True
        Next
        ' The warning window receives the archive's name and Dest as its target before OK.
        UI.Expect(Of frmWarning)(Sub(w)
                                     w.tbName.Text = Name
                                     w.tbPath.Text = h.Dest
                                     w.btnOK.PerformClick()
                                 End Sub)
        ' Only when Dest is missing is a question expected, answered Yes. A second Archive in the
        ' same test finds the folder that the first one created.
        If Not IO.Directory.Exists(h.Dest) Then UI.ExpectMessage(DialogResult.Yes)
        Return Confirm(f)
    End Function

    ''' <summary>
    ''' Starts the chosen job with OK and gives the text of the log that it shows.
    ''' </summary>
    Friend Shared Function Confirm(ByVal f As frmArchive) As String
        ' Log stays empty when no log window appears.
        Dim Log As String = ""
        UI.Expect(Of frmLog)(Sub(l)
                                 ' The text is read before Close, because the window is not used
                                 ' after it closes.
                                 Log = l.RT.Text
                                 l.Close()
                             End Sub)
        ' OK starts the job, and Log is returned only after PerformClick comes back, by which time
        ' the handler above has filled it.
        f.btnOK.PerformClick()
        Return Log
    End Function

    ''' <summary>
    ''' The volume folder (…\Disk0001\) of the archive called Name.
    ''' </summary>
    Friend Shared Function Volume(ByVal h As Host, ByVal Name As String) As String
        ' Takes the first subfolder of Dest/Name and its Disk0001, giving a path such as
        ' Dest/Yearly/<subfolder>/Disk0001/.
        Return IO.Directory.GetDirectories(h.Dest & "/" & Name)(0) & "/Disk0001/"
    End Function

    <Fact>
    Public Sub Start_EndsOnTheLicenceRestriction()
        ' Under the test host the program's folder is the host's: settings.ini goes there for the run.
        Dim Settings As String = IO.Path.Combine(Application.StartupPath, "settings.ini")
        ' DatabasePath has no trailing backslash and DocumentPath has one. The asserts show a
        ' backslash added to the first and the second left as written.
        IO.File.WriteAllText(Settings, "[Locations]" & vbLf & "DatabasePath=/tmp/hostdb" & vbLf & "DocumentPath=/tmp/hostdocs\" & vbLf)
        Try
            UI.Begin()
            ' Two messages are arranged before Main runs: the KEYLIB message and the restriction
            ' notice.
            UI.ExpectMessage()
            UI.ExpectMessage()
            mdlMain.Main()
            UI.Finish()
        Finally
            ' The file is removed even when Main throws, so it does not stay in the program's
            ' folder for later tests.
            IO.File.Delete(Settings)
        End Try
        Assert.Equal("/tmp/hostdb\", DBPath)
        Assert.Equal("/tmp/hostdocs\", DocPath)
        Assert.Contains("KEYLIB", UI.Messages(0))
        Assert.Equal("Your version of software is running with restrictions", UI.Messages(1))
    End Sub

    <Fact>
    Public Sub SignIn_AdmitsOnlyAUserWithTheArchiveRight()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            Assert.True(f.Visible)
            ' The user has to be cast to SOUser to read Usr_nm.
            Assert.Equal("admin", CType(g_ManagerApplication.SecurityManager.User, SONETManager.SOUser).Usr_nm)
            f.Close()
            ' clerk has only VIEW, so SignIn returns Nothing after the refusal message.
            Assert.Null(h.SignIn("clerk", Refused:=True))
            Assert.Equal("You do not have enought rights to archive", UI.Messages.Last)
            ' An unknown user gets a message and the login window stays open, so Cancel then
            ' closes it with DialogResult.Cancel.
            UI.Expect(Of SONETManager.frmManagerLogin)(Sub(d)
                                                           d.tbUser.Text = "nobody"
                                                           d.btnOK.PerformClick()
                                                       End Sub)
            UI.ExpectMessage()
            UI.Expect(Of SONETManager.frmManagerLogin)(Sub(d) d.btnCancel.PerformClick())
            Assert.Equal(DialogResult.Cancel, New SONETManager.frmManagerLogin().ShowDialog())
            UI.Finish()
        End Using
    End Sub

    <Fact>
    Public Sub ArchiveWindow_KeepsItsPlace_StartsOver_Closes()
        Using h As New Host
            UI.Begin()
            ' The window is expected to take its position from this "x,y" registry value on
            ' opening and to write its new position back on closing.
            Registry.CurrentUser.CreateSubKey("Software\MiteRen\Archive").SetValue("Location", "120,45")
            Dim f As frmArchive = h.SignIn("admin")
            Assert.Equal(New Point(120, 45), f.Location)
            ' Restore mode shows tbbLog, and Start Over brings back the first choice between
            ' archive and restore.
            UI.Click(f.tbMain, f.tbbRestore)
            Assert.Equal("Restore from 'Archive Log' or from 'Archive Volume'?", f.lblDirections.Text)
            Assert.True(f.tbbLog.Visible)
            f.btnStartOver.PerformClick()
            Assert.Equal("'Archive to volume' or 'Restore from volume'?", f.lblDirections.Text)
            Assert.False(f.tbbLog.Visible)
            Assert.True(f.tbbArchive.Visible AndAlso f.tbbRestore.Visible)
            f.Location = New Point(130, 55)
            f.btnClose.PerformClick()
            Assert.True(f.IsDisposed)
            Assert.Equal("130,55", Registry.CurrentUser.OpenSubKey("Software\MiteRen\Archive").GetValue("Location"))
            UI.Finish()
        End Using
    End Sub

    <Fact>
    Public Sub Archive_MovesAFolderWithEveryKindOfDocumentIntoAVolume()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            Dim Log As String = Archive(h, f, "Yearly", "F1")
            UI.Finish()
            Dim Vol As String = Volume(h, "Yearly")
            Dim VolDb As String = Vol & "database/"
            ' Gone from the host's tables and disk, F2 left alone.
            Assert.Equal({"F2"}, Host.Rows(h.Db, "select * from FOLDER", "FLD_ID"))
            Assert.Empty(Host.Rows(h.Db, "select * from XDOC where FLD_ID='F1'", "DOC_ID"))
            For Each t As String In {"MED01", "REFER01", "CONS01", "SFVITALS", "allannotations", "asform"}
                Assert.Equal({"F2"}, Host.Rows(h.Db, "select * from " & t, "FLD_ID"))
            Next
            ' The triage tables sit in the ctriage subfolder, so they are read through a
            ' connection to that folder.
            Assert.Equal({"F2"}, Host.Rows(h.Db & "ctriage", "select * from trnupd", "FLD_ID"))
            Assert.False(IO.Directory.Exists(h.Docs & "F1DIR"))
            ' In the volume: rows, per-type tables, memo texts and files.
            Assert.Equal({"F1"}, Host.Rows(VolDb, "select * from FOLDER", "FLD_ID"))
            ' One XDOC row for each of the eight Doc calls Host made for F1.
            Assert.Equal(8, Host.Rows(VolDb, "select * from XDOC", "DOC_ID").Count)
            ' Formatting with the invariant culture gives "12.00" whatever the machine's decimal
            ' separator is.
            Assert.Equal({"12.00"}, Host.Rows(VolDb, "select * from MED01", "DOSE").ConvertAll(Function(v) CDec(v).ToString("0.00", Globalization.CultureInfo.InvariantCulture)))
            Assert.Equal({"Referred to [clinic]?" & vbCrLf & "Yes; today"}, Host.Rows(VolDb, "select * from REFER01", "NOTE"))
            Assert.Equal({New String("c"c, 250)}, Host.Rows(VolDb, "select * from CONS01", "NOTE"))
            Assert.Equal({"SFVITALS"}, Host.Rows(VolDb, "select * from FORMDEF", "TABLENAME"))
            Assert.Equal({"72"}, Host.Rows(VolDb, "select * from SFVITALS", "PULSE"))
            Assert.Equal({"asform of F1"}, Host.Rows(VolDb, "select * from asform", "NOTE"))
            ' Each of the 13 triage tables holds exactly F1's row, for example "mtests F1".
            For Each t As String In Host.Triage
                Assert.Equal({t & " F1"}, Host.Rows(VolDb & "ctriage", "select * from " & t, "ITEM"))
            Next
            For Each File As String In {"scan.jpg", "scan.jpg.SOT", "scan.SOA", "letter.pdf"}
                Assert.True(IO.File.Exists(Vol & "document/F1DIR/" & File), File)
            Next
            ' The volume's records, and the archive log in the host's.
            Dim VolId As String = Host.Rows(Vol, "select * from VOLINFO", "VOL_ID").Single
            Assert.Equal({VolId}, Host.Rows(h.Db, "select * from ARCVOL", "VOL_ID"))
            ' Nine ARCDAT rows for the volume, one more than F1's eight documents, and VOLDAT in
            ' the volume holds the same count.
            Assert.Equal(9, Host.Rows(h.Db, "select * from ARCDAT where VOL_ID='" & VolId & "'", "FLD_ID").Count)
            Assert.Equal(9, Host.Rows(Vol, "select * from VOLDAT", "FLD_ID").Count)
            ' LOGPATH names the log file, which lies under Docs/logs.
            Dim LogName As String = Host.Rows(h.Db, "select * from ARCVOL", "LOGPATH").Single
            Assert.True(IO.File.Exists(h.Docs & "logs/" & LogName))
            Assert.Contains("Folder:  ID# (P-100) successfully copied", Log)
            Assert.Contains("Folder  ID# (P-100) was deleted", Log)
        End Using
    End Sub

    <Fact>
    Public Sub AdvancedSearch_FillsTheFolderListFromTheConditions()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            ' A filter with nothing set, then Archive mode, where the tbbA button becomes visible.
            UI.Expect(Of frmFilter)(Sub(d) d.btnOK.PerformClick())
            UI.Click(f.tbMain, f.tbbArchive)
            Assert.True(f.tbbA.Visible)
            UI.Click(f.tbMain, f.tbbA)
            ' The search window is looked up among the open forms. Single also checks that exactly
            ' one of them is open.
            Dim s As SearchForm = Application.OpenForms.OfType(Of SearchForm).Single
            ' The close box, right after the window opens and again after a search.
            s.Close()
            Assert.True(s.IsDisposed)
            UI.Click(f.tbMain, f.tbbA)
            s = Application.OpenForms.OfType(Of SearchForm).Single
            Search.Table(s, "Medications")
            Search.Condition(s, 0, "Folder", "Contains", "F1")
            Search.Condition(s, 1, "Given", "More", "1/1/2021")
            ' The date's editor no longer keeps the 24 characters of the Folder field before it.
            Assert.Equal(32767, s.tbValue.MaxLength)
            ' For F1's row all four conditions hold: the folder contains "F1", 2 January 2021 is
            ' after 1/1/2021, 12 equals 12 and 12 is more than 11.6. F2's row has the same dose
            ' and date but fails the Folder condition.
            Search.Condition(s, 2, "Dose", "Equal", "12")
            Search.Condition(s, 3, "Dose", "More", "11.6")
            s.btnSearch.PerformClick()
            s.Close()
            Assert.True(s.IsDisposed)
            Assert.True(f.Visible)
            UI.Finish()
            ' Only F1 is listed after the search, shown under its folder name.
            Assert.Equal({"F1"}, f.lvFldsDocs.Items.Cast(Of ListViewItem).Select(Function(i) i.Name))
            Assert.Equal("Smith John", f.lvFldsDocs.Items(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreFromLog_BringsTheFolderBack()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            Archive(h, f, "Yearly", "F1")
            ' The host's FOLDER columns grew wider since: the shorter archived texts go in whole.
            h.Remake("FOLDER", "DESCRIPT C(40)", "DESCRIPT C(60)")
            ' Remake left FOLDER empty, so F2 is added back with only its id.
            h.Add("FOLDER", "FLD_ID", "F2")
            UI.Click(f.tbMain, f.tbbRestore)
            UI.Click(f.tbMain, f.tbbLog)
            ' Node 0 is the "All" entry, and node 1 is the one volume made above.
            Assert.Equal("All", f.tvVols.Nodes(0).Text)
            Dim Vol As TreeNode = f.tvVols.Nodes(1)
            ' No child node is red here, unlike the moved volume in RuleTests.
            Assert.True(Vol.Nodes.Cast(Of TreeNode).All(Function(n) n.ForeColor <> Color.Red))
            f.tvVols.SelectedNode = Vol
            Assert.Equal({"Smith John"}, f.lvFldsDocs.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            f.lvFldsDocs.Items(0).Selected = True
            ' A restore cut short earlier left the first triage table's row: the others still come back.
            Host.Insert(Host.Connect(h.Db & "ctriage"), "bldrpt", "DOC_ID", "F1TRI", "FLD_ID", "F1", "ITEM", "bldrpt F1")
            Restore(f)
            UI.Finish()
            Restored(h)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreFromVolume_BringsTheFolderBack()
        Using h As New Host
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            Archive(h, f, "Yearly", "F1")
            ' A folder row of the volume's database that its VOLDAT does not list is not offered.
            Host.Insert(Host.Connect(Volume(h, "Yearly") & "database"), "FOLDER", "FLD_ID", "F9", "DESCRIPT", "Not in this volume")
            UI.Click(f.tbMain, f.tbbRestore)
            ' Only a folder that holds an archive is taken; the tree marks the archives below.
            UI.Expect(Of frmPathAdv)(Sub(p)
                                         p.tbPath.Text = h.Dest
                                         ' OK stays disabled while the path points at Dest itself,
                                         ' which holds no archive.
                                         Assert.False(p.btnOK.Enabled)
                                         ' Disk0001 lies four levels below the tree's first root,
                                         ' and ImageIndex 1 is the mark this test expects for an
                                         ' archive.
                                         Dim Disk As TreeNode = p.tvDir.Nodes(0).Nodes(0).Nodes(0).Nodes(0)
                                         Assert.Equal({"Disk0001", "1"}, {Disk.Text, CStr(Disk.ImageIndex)})
                                         p.tvDir.SelectedNode = Disk
                                         p.btnOK.PerformClick()
                                     End Sub)
            ' tbbList lists the folders of the volume chosen in frmPathAdv.
            UI.Click(f.tbMain, f.tbbList)
            f.tvVols.SelectedNode = f.tvVols.Nodes(0)
            Assert.Equal({"Smith John"}, f.lvFldsDocs.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            f.lvFldsDocs.Items(0).Selected = True
            Restore(f)
            UI.Finish()
            Restored(h)
        End Using
    End Sub

    ''' <summary>
    ''' Restores the selected folders, giving the volume's new place when it has moved, and gives the
    ''' text of the log that was shown.
    ''' </summary>
    Friend Shared Function Restore(ByVal f As frmArchive, Optional ByVal MovedTo As String = Nothing) As String
        ' frmFldList is answered OK. A moved volume then needs its new path given in frmPathAdv
        ' before the job is confirmed.
        UI.Expect(Of frmFldList)(Sub(d) d.btnOK.PerformClick())
        If MovedTo IsNot Nothing Then
            UI.Expect(Of frmPathAdv)(Sub(p)
                                         p.tbPath.Text = MovedTo
                                         p.btnOK.PerformClick()
                                     End Sub)
        End If
        Return Confirm(f)
    End Function

    Private Shared Sub Restored(ByVal h As Host)
        ' Sorted because the order in which rows come back is not fixed.
        Assert.Equal({"F1", "F2"}, Host.Rows(h.Db, "select * from FOLDER", "FLD_ID").OrderBy(Function(v) v))
        Assert.Equal(8, Host.Rows(h.Db, "select * from XDOC where FLD_ID='F1'", "DOC_ID").Count)
        For Each t As String In {"MED01", "REFER01", "CONS01", "SFVITALS", "allannotations", "asform"}
            Assert.Equal({"F1", "F2"}, Host.Rows(h.Db, "select * from " & t, "FLD_ID").OrderBy(Function(v) v))
        Next
        ' The memo text, CRLF included, returns exactly as Host wrote it.
        Assert.Equal({"Referred to [clinic]?" & vbCrLf & "Yes; today"}, Host.Rows(h.Db, "select * from REFER01 where FLD_ID='F1'", "NOTE"))
        ' Two rows in each table: F2's, which was never archived, and F1's restored one.
        Assert.Equal(2, Host.Rows(h.Db & "ctriage", "select * from bldrpt", "FLD_ID").Count)
        Assert.Equal(2, Host.Rows(h.Db & "ctriage", "select * from trnupd", "FLD_ID").Count)
        ' The file's content "image F1" shows it is the archived file itself.
        Assert.Equal("image F1", IO.File.ReadAllText(h.Docs & "F1DIR/scan.jpg"))
        Assert.True(IO.File.Exists(h.Docs & "F1DIR/letter.pdf"))
        ' One log from the archive and one from the restore.
        Assert.Equal(2, IO.Directory.GetFiles(h.Docs & "logs").Length)
    End Sub

    <Fact>
    Public Sub FolderSizes_FillInTheBackground()
        Using h As New Host
            Using File As IO.FileStream = IO.File.OpenWrite(h.Docs & "F2DIR/letter.pdf")
                ' The letter's 1572856 bytes plus the 8 of scan.jpg ("image F2") make 1572864,
                ' which is 1.5 × 1048576.
                File.SetLength(1572864 - 8)
            End Using
            UI.Begin()
            Dim f As frmArchive = h.SignIn("admin")
            UI.Expect(Of frmFilter)(Sub(d)
                                        d.cbFldSize.Checked = True
                                        d.btnOK.PerformClick()
                                    End Sub)
            UI.Click(f.tbMain, f.tbbArchive)
            ' Waits until the background worker has finished and F2's size column is filled, since
            ' the sizes arrive after the list is shown.
            UI.WaitFor(Function() Not f.BW.IsBusy AndAlso f.lvFldsDocs.Items("F2").SubItems(5).Text <> "")
            UI.Finish()
            Assert.Equal("1.5MB", f.lvFldsDocs.Items("F2").SubItems(5).Text)
        End Using
    End Sub
End Class
