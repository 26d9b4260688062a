Imports SONETManager

' A host database in a temporary folder, made through stubs/ADODB like the host would have it:
' the tables the jobs read, two patient folders with one document of every kind, their files,
' and settings.ini with its users. SignIn then does what Main does after the licence check.
Friend Class Host
    Implements IDisposable

    ''' <summary>
    ''' The folder name ends in a new Guid in "N" form (32 hex digits, no hyphens), so each Host
    ''' gets its own tree under the temp path, and Dispose can delete it whole.
    ''' </summary>
    Public ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath, "norvilor-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Db and Docs end in "/" because the code below appends table, file and folder names to them
    ''' directly, as in Db &amp; "MED01.dbf" or Docs &amp; "F1DIR/".
    ''' </summary>
    Public ReadOnly Db As String = Dir & "/database/"
    Public ReadOnly Docs As String = Dir & "/documents/"
    ''' <summary>
    ''' Dest is not created here and has no trailing "/". JobTests.Archive checks whether it exists
    ''' to decide if the program will ask about creating it.
    ''' </summary>
    Public ReadOnly Dest As String = Dir & "/dest"
    ''' <summary>
    ''' The one connection to the free tables in Db. The constructor opens it, and Add and Remake
    ''' keep using it for the Host's lifetime.
    ''' </summary>
    Private cn As New ADODB.Connection

    ''' <summary>
    ''' Each entry is a table name followed by its column list in CREATE DBF syntax. Remake finds an
    ''' entry by exact name and edits the column text, so the text given to Remake must match these
    ''' strings character for character.
    ''' </summary>
    Private Shared ReadOnly Tables As String()() = {
        New String() {"FOLDER", "FLD_ID C(24), DESCRIPT C(40), VISIBLE_ID C(20), STATUS C(25), SRC_STE_ID C(8), SRC_USR_NM C(20), USR_STE_NM C(20), CREATEDATE D, INACTIVE L, LOCATION C(40)"},
        New String() {"XDOC", "DOC_ID C(24), FLD_ID C(24), DESCRIPT C(40), VISIBLE_ID C(20), DOCTYPE C(12), LOCATION C(60), TEMPLATEID C(36)"},
        New String() {"ARCVOL", "VOL_ID C(24), DESCRIPT C(40), VOL_NAME C(20), VOL_SET C(20), USR_NM C(20), USR_ID C(24), DATE D, TIME C(8), LOCATION C(200), LOGPATH C(60)"},
        New String() {"ARCDAT", "VOL_ID C(24), FLD_ID C(24), FLD_DESC C(40), FLD_VIS_ID C(20), DOC_ID C(24), DOC_DESC C(40)"},
        New String() {"MED01", "FLD_ID C(24), DOC_ID C(24), DOSE N(10, 2), GIVEN T, TIMES I"},
        New String() {"REFER01", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"CONS01", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"FORMDEF", "TEMPLATEID C(36), DESCRIPT C(40), TABLENAME C(20)"},
        New String() {"SFVITALS", "DOC_ID C(24), FLD_ID C(24), PULSE N(5, 0)"},
        New String() {"allannotations", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"lesionannotations", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"lesionannotationspvs", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"biopsyannotations", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"biopsyannotationspvs", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"asform", "DOC_ID C(24), FLD_ID C(24), NOTE M"},
        New String() {"xsystables", "TABLE_NAME C(20), DESCRIPT C(40)"},
        New String() {"xsysfields", "TABLE_NAME C(20), FIELD_NAME C(10), DESCRIPT C(40), VQUARY C(1)"}}

    ''' <summary>
    ''' One table per name is made in the ctriage subfolder, and Folder puts one row into each of
    ''' them for every folder. The tests loop over this same array to check all of them.
    ''' </summary>
    Public Shared ReadOnly Triage As String() = {"bldrpt", "cthist", "ctmeds", "dactmi", "dcpnyd", "dhfail", "dother", "dsvary", "dusang", "dvalds", "mtests", "pcpque", "trnupd"}

    Public Sub New()
        ' Creating the ctriage subfolder also creates the database folder above it.
        IO.Directory.CreateDirectory(Db & "ctriage")
        IO.Directory.CreateDirectory(Docs)
        ' The Users section gives admin both VIEW and ARCHIVE but clerk only VIEW. SignIn's
        ' refusal path and its test depend on that difference.
        IO.File.WriteAllText(Dir & "/settings.ini", "[Locations]" & vbLf & "DatabasePath=" & Db & vbLf & "DocumentPath=" & Docs & vbLf &
                             "[Users]" & vbLf & "admin=VIEW,ARCHIVE" & vbLf & "clerk=VIEW" & vbLf)
        ' SourceType=DBF treats every .dbf file in the folder as a free table. Deleted=Yes hides
        ' rows that are marked deleted from every query made through this connection.
        cn.Open("Driver={Microsoft Visual FoxPro Driver};SourceDB=" & Db & ";SourceType=DBF;Deleted=Yes;")
        For Each t As String() In Tables
            cn.Execute("CREATE DBF '" & Db & t(0) & ".dbf' (" & t(1) & ")")
        Next
        ' The empty container file is what the second connection in Folder names with
        ' SourceType=DBC. The triage tables themselves are still created through cn, by path.
        IO.File.WriteAllText(Db & "ctriage/ctriage.dbc", "")
        For Each t As String In Triage
            cn.Execute("CREATE DBF '" & Db & "ctriage/" & t & ".dbf' (DOC_ID C(24), FLD_ID C(24), ITEM C(20))")
        Next
        ' These rows describe MED01 to the search window: the table's title and the three fields
        ' with their titles. AdvancedSearch and Search pick them by exactly these titles.
        Add("xsystables", "TABLE_NAME", "MED01", "DESCRIPT", "Medications")
        Add("xsysfields", "TABLE_NAME", "MED01", "FIELD_NAME", "DOSE", "DESCRIPT", "Dose", "VQUARY", "T")
        Add("xsysfields", "TABLE_NAME", "MED01", "FIELD_NAME", "GIVEN", "DESCRIPT", "Given", "VQUARY", "T")
        Add("xsysfields", "TABLE_NAME", "MED01", "FIELD_NAME", "FLD_ID", "DESCRIPT", "Folder", "VQUARY", "T")
        ' Links template T-VITALS to table SFVITALS. Doc gives SOFORM01 documents that template
        ' id, and the archive test expects this FORMDEF row in the volume.
        Add("FORMDEF", "TEMPLATEID", "T-VITALS", "DESCRIPT", "Vitals", "TABLENAME", "SFVITALS")
        ' The two folders differ in site, status, creation year (2020 against 2022, split by the
        ' 1/1/2021 filters), inactive flag, name and visible id. This lets each filter criterion
        ' pick exactly one of them.
        Folder("F1", "Smith John", "P-100", "OPEN", "S1", #3/1/2020#, False)
        Folder("F2", "Brown Anna", "P-200", "CLOSED", "S2", #6/1/2022#, True)
    End Sub

    ''' <summary>
    ''' A folder with one document of every kind the archive knows, and the files they name.
    ''' </summary>
    Public Sub Folder(ByVal Id As String, ByVal Name As String, ByVal Visible As String, ByVal Status As String, ByVal Site As String, ByVal Created As Date, ByVal Inactive As Boolean)
        ' LOCATION holds only the folder's own subfolder name under Docs: for Id "F1" it is
        ' "F1DIR".
        Add("FOLDER", "FLD_ID", Id, "DESCRIPT", Name, "VISIBLE_ID", Visible, "STATUS", Status, "SRC_STE_ID", Site, "SRC_USR_NM", "admin", "CREATEDATE", Created, "INACTIVE", Inactive, "LOCATION", Id & "DIR")
        Dim Files As String = Docs & Id & "DIR/"
        IO.Directory.CreateDirectory(Files)
        ' Every Doc call adds one XDOC row with DOC_ID Id & Kind, for example "F1IMG". There are
        ' eight such calls, which is the count of 8 the tests expect per folder.
        Doc(Id, "IMG", "IMAGE", "scan.jpg")
        IO.File.WriteAllText(Files & "scan.jpg", "image " & Id)
        ' The .SOT and .SOA side files accompany the image, and the archive test checks that all
        ' three are copied into the volume.
        IO.File.WriteAllText(Files & "scan.jpg.SOT", "thumb")
        IO.File.WriteAllText(Files & "scan.SOA", "notes")
        Doc(Id, "PDF", "LETTER", "letter.pdf")
        IO.File.WriteAllText(Files & "letter.pdf", New String("x"c, 2048))
        Doc(Id, "MED", "MED01", "")
        ' DOSE 12 in an N(10, 2) column comes back as 12.00. GIVEN, 2 January 2021, lies after the
        ' 1/1/2021 bound that the search tests use.
        Add("MED01", "FLD_ID", Id, "DOC_ID", Id & "MED", "DOSE", 12D, "GIVEN", #1/2/2021 10:30:00 AM#, "TIMES", 3)
        Doc(Id, "REF", "REFER01", "")
        ' The memo holds brackets, a question mark, a CRLF and a semicolon, and the tests compare
        ' this text exactly after it is archived and restored.
        Add("REFER01", "DOC_ID", Id & "REF", "FLD_ID", Id, "NOTE", "Referred to [clinic]?" & vbCrLf & "Yes; today")
        Doc(Id, "CON", "CONS01", "")
        ' A 250-character memo lets the archive test check that long memo text survives unchanged.
        Add("CONS01", "DOC_ID", Id & "CON", "FLD_ID", Id, "NOTE", New String("c"c, 250))
        Doc(Id, "SOF", "SOFORM01", "")
        Add("SFVITALS", "DOC_ID", Id & "SOF", "FLD_ID", Id, "PULSE", 72)
        Doc(Id, "TRI", "CTRIAGE", "")
        ' The triage tables are written through their own connection on ctriage.dbc, not through
        ' cn on the parent folder.
        Dim Tri As New ADODB.Connection
        Tri.Open("Driver={Microsoft Visual FoxPro Driver};SourceDB=" & Db & "ctriage/ctriage.dbc;SourceType=DBC;Deleted=Yes;")
        For Each t As String In Triage
            ' Each row's ITEM is the table name and the folder id, for example "bldrpt F1". The
            ' archive test compares against exactly this text.
            Insert(Tri, t, "DOC_ID", Id & "TRI", "FLD_ID", Id, "ITEM", t & " " & Id)
        Next
        Doc(Id, "ASF", "ASFORM", "")
        ' The ASFORM document spreads its data over six tables, each row carrying the same DOC_ID,
        ' for example "F1ASF".
        For Each t As String In New String() {"allannotations", "lesionannotations", "lesionannotationspvs", "biopsyannotations", "biopsyannotationspvs", "asform"}
            Add(t, "DOC_ID", Id & "ASF", "FLD_ID", Id, "NOTE", t & " of " & Id)
        Next
    End Sub

    Private Sub Doc(ByVal Fld As String, ByVal Kind As String, ByVal DocType As String, ByVal Location As String)
        ' DESCRIPT becomes, for example, "PDF of F1", the text that RuleTests finds in the "does
        ' not fit an empty volume" error. Only SOFORM01 documents get a TEMPLATEID, which FORMDEF
        ' resolves to SFVITALS.
        Add("XDOC", "DOC_ID", Fld & Kind, "FLD_ID", Fld, "DESCRIPT", Kind & " of " & Fld, "VISIBLE_ID", Fld & "-" & Kind, "DOCTYPE", DocType, "LOCATION", Location, "TEMPLATEID", If(DocType = "SOFORM01", "T-VITALS", ""))
    End Sub

    ''' <summary>
    ''' Makes a table again, empty, with one column's definition changed (for example wider).
    ''' </summary>
    Public Sub Remake(ByVal Table As String, ByVal Column As String, ByVal NewColumn As String)
        ' Deleting the file drops all of the table's rows, so the caller must add back any rows it
        ' still needs, as RestoreFromLog does for F2.
        IO.File.Delete(Db & Table & ".dbf")
        ' For example, Remake("FOLDER", "DESCRIPT C(40)", "DESCRIPT C(60)") recreates FOLDER with
        ' a wider DESCRIPT and leaves the other columns as they are in Tables.
        cn.Execute("CREATE DBF '" & Db & Table & ".dbf' (" & Tables.First(Function(t) t(0) = Table)(1).Replace(Column, NewColumn) & ")")
    End Sub

    ''' <summary>
    ''' Values alternate between a field name and its value; Add only passes them on to Insert on
    ''' cn.
    ''' </summary>
    Public Sub Add(ByVal Table As String, ByVal ParamArray Values As Object())
        Insert(cn, Table, Values)
    End Sub

    ''' <summary>
    ''' Shared so that tests can add rows through any connection, such as one to a volume's database
    ''' or to ctriage. Fields that are not named keep the blank values of a new row.
    ''' </summary>
    Friend Shared Sub Insert(ByVal Conn As ADODB.Connection, ByVal Table As String, ByVal ParamArray Values As Object())
        Dim rs As New ADODB.Recordset
        rs.Open(Table, Conn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdTable)
        rs.AddNew()
        ' Values(i) is a field name and Values(i + 1) is its value, so Values must hold whole
        ' pairs: an odd count would index past the end.
        For i As Integer = 0 To Values.Length - 1 Step 2
            rs.Fields(Values(i)).Value = Values(i + 1)
        Next
        ' Update writes the new row, and the recordset is closed after every single insert.
        rs.Update()
        rs.Close()
    End Sub

    ''' <summary>
    ''' The trimmed values of one column of the rows that Sql selects, in a folder of tables.
    ''' </summary>
    Public Shared Function Rows(ByVal Folder As String, ByVal Sql As String, ByVal Column As String) As List(Of String)
        Dim Found As New List(Of String)
        ' Each call opens a fresh connection to Folder, so Rows sees whatever has been written to
        ' those tables by then, including the program's own changes.
        Dim rs As ADODB.Recordset = Connect(Folder).Execute(Sql)
        While Not rs.EOF
            Found.Add(StrNull(rs.Fields(Column).Value))
            rs.MoveNext()
        End While
        Return Found
    End Function

    ''' <summary>
    ''' A connection to a folder of tables.
    ''' </summary>
    Public Shared Function Connect(ByVal Folder As String) As ADODB.Connection
        Dim c As New ADODB.Connection
        ' Uses the same driver options as the constructor, Deleted=Yes included, so rows the
        ' program deleted do not show up in the tests' counts.
        c.Open("Driver={Microsoft Visual FoxPro Driver};SourceDB=" & Folder & ";SourceType=DBF;Deleted=Yes;")
        Return c
    End Function

    ''' <summary>
    ''' What Main does after the licence check: the started host, the paths it read, the sign-in,
    ''' the ARCHIVE right and the Archive window.
    ''' </summary>
    Public Function SignIn(ByVal User As String, Optional ByVal Refused As Boolean = False) As frmArchive
        ' The Manager is given Dir, where the constructor wrote settings.ini with the two users.
        g_ManagerApplication = New Manager(Dir)
        g_ManagerApplication.Start(Dir)
        ' The paths are set to the host's folders, each ending in "/".
        DBPath = Db
        DocPath = Docs
        ' The login answer has to be arranged before ShowDialog, because ShowDialog blocks until
        ' the modal window closes.
        UI.Expect(Of frmManagerLogin)(Sub(f)
                                          f.tbUser.Text = User
                                          f.btnOK.PerformClick()
                                      End Sub)
        ' A user without ARCHIVE reaches the MsgBox below, so a caller that expects refusal sets
        ' Refused to have that message answered.
        If Refused Then UI.ExpectMessage()
        Dim OLogin As New frmManagerLogin
        If OLogin.ShowDialog = DialogResult.OK Then
            If g_ManagerApplication.SecurityManager.User.HasRight("ARCHIVE") Then
                ' frArchive holds the window for the rest of the test; Dispose sets it back to
                ' Nothing.
                frArchive = New frmArchive()
                frArchive.Show()
                Return frArchive
            Else
                MsgBox("You do not have enought rights to archive", MsgBoxStyle.Information)
            End If
        End If
        ' Returned both after a cancelled login and after a refusal.
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList takes a copy first, because disposing a form removes it from OpenForms while the
        ' loop is still running.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
        frArchive = Nothing
        ' An IOException while deleting leaves the temp folder behind instead of failing a test
        ' that has already finished.
        Try
            IO.Directory.Delete(Dir, True)
        Catch ex As IO.IOException
        End Try
    End Sub
End Class
