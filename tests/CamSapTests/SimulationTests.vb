Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars
Imports CamSapSimulation

''' <summary>
''' CamSapSimulation's window, created as the program creates it, with its config, against the test
''' database; keys and clicks go through the test display as a user's would.
''' </summary>
<TestFixture>
Public Class SimulationTests
    ''' <summary>
    ''' The form under test, kept here so TearDown can close it if a test leaves it open.
    ''' </summary>
    Private _form As Form1
    ''' <summary>
    ''' Filled in SetUp from the form's own GetUserCfgDir, so the tests look where Form1 reads and
    ''' writes its layouts.
    ''' </summary>
    Private CfgDir As String
    ''' <summary>
    ''' The six layout files Form1 writes on close. SetUp deletes them, and the Close_ test checks
    ''' they all appear and all go.
    ''' </summary>
    Private ReadOnly Layouts() As String = {"DM.xml", "TB.xml", "UG1.xml", "UG2.xml", "UG3.xml", "UG4.xml"}

    <SetUp>
    Public Sub SetUp()
        Reset()
        WriteConfig("CamSapSimulation", "002_CamSapSimulation")
        WriteConfig("CamSapIFace", "001_CamSapIFace")
        ' Both the form and the pass it starts take their temp path from TMPDIR, so Prt.xml and
        ' logs land in WorkDir.
        Environment.SetEnvironmentVariable("TMPDIR", WorkDir)
        ' PrtDxf is where F3 looks for drawings, and SapDxf is where F6 copies them under the new
        ' DOKNR.
        Directory.CreateDirectory(Path.Combine(WorkDir, "PrtDxf"))
        Directory.CreateDirectory(Path.Combine(WorkDir, "SapDxf"))
        AsProgram(GetType(Form1).Assembly)
        ' The folder that Form1 keeps its layout files in (Mono names it after the calling assembly).
        CfgDir = GetType(Form1).GetMethod("GetUserCfgDir", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(New Form1, Nothing)
        ' Deleting the layouts gives each test the default grid and window layout.
        Directory.CreateDirectory(CfgDir)
        For Each f As String In Layouts
            File.Delete(Path.Combine(CfgDir, f))
        Next
        Sql("sap", "INSERT INTO NC_HLB VALUES ('4711', 'S235', '1000,00x2000,00x1,50', 'Stahl')")
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' A test may already have closed or disposed the form, for example with ctrl+alt+F4.
        If _form IsNot Nothing AndAlso Not _form.IsDisposed Then _form.Close()
        _form = Nothing
        Environment.SetEnvironmentVariable("TMPDIR", Nothing)
    End Sub

    Private Function Start() As Form1
        ' Load runs during Show, and the 300 ms pump lets queued layout and binding messages
        ' finish before a test reads the grids.
        _form = New Form1
        _form.Show()
        Pump(300)
        Return _form
    End Function

    Private Sub Pump(ByVal ms As Integer)
        ' The tests run on the form's thread, so nothing typed or clicked through xdotool is
        ' handled unless this loop pumps messages. It always pumps at least once.
        Dim until As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < until
    End Sub

    Private Sub Key(ByVal keys As String)
        ' The title must match exactly. The window is focused and given time before the key, then
        ' 700 ms more so the key's handler can finish.
        Dim window As String = WaitForWindow("^SAP - Simulation$")
        Process.Start("xdotool", "windowfocus " & window).WaitForExit()
        Pump(100)
        PressKey(window, keys)
        Pump(700)
    End Sub

    ' Answers the next message box whose title matches, from another thread; True when one came.
    Private Function AnswerBox(ByVal pattern As String, Optional ByVal seconds As Integer = 20) As Threading.Tasks.Task(Of Boolean)
        ' A message box blocks the form's thread, so the answer comes from a pool thread. The
        ' caller must start this before the action that opens the box, then read Result.
        Return Threading.Tasks.Task.Run(Function()
                                            Dim box As String = WaitForWindow(pattern, seconds)
                                            If box <> "" Then PressKey(box, "Return")
                                            Return box <> ""
                                        End Function)
    End Function

    Private Function Grid(ByVal n As Integer) As Infragistics.Win.UltraWinGrid.UltraGrid
        Return Part(_form, "UltraGrid" & n)
    End Function

    Private Function Table(ByVal n As Integer) As DataTable
        Return Grid(n).DataSource
    End Function

    ' The grid of a band, as the user sees it.
    Private Function View(ByVal n As Integer, Optional ByVal band As Integer = 0) As DataGridView
        ' Each DataGridView child of the grid stands for one band; band 1 of grid 4 shows NC_PO.
        Return Grid(n).Controls.OfType(Of DataGridView)().ElementAt(band)
    End Function

    Private Function Column(ByVal t As DataTable, ByVal name As String) As String
        ' Deleted rows are skipped because their current values can't be read.
        Return String.Join(",", t.Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted).Select(Function(r) r(name).ToString))
    End Function

    Private Sub Drawings(ByVal ParamArray names() As String)
        For Each n As String In names
            File.WriteAllText(Path.Combine(WorkDir, "PrtDxf", n & ".dxf"), "0" & vbLf & "EOF")
        Next
    End Sub

    ''' <summary>
    ''' Each position is "ISTAT/NCSTAT". VORNR counts from 1, while DOKNR counts from 0, so A1's
    ''' first position is A1_0. MENGE is always 5.
    ''' </summary>
    Private Sub Order(ByVal aufnr As String, ByVal istat As String, ByVal ncstat As String, ByVal ParamArray positions() As String)
        Sql("sap", "INSERT INTO NC_KO (AUFNR, MATNR, ISTAT, NCSTAT, ERNAM, MANDT) VALUES (@p0, '4711', @p1, @p2, 'SAP', '100')", aufnr, istat, ncstat)
        For i As Integer = 0 To positions.Length - 1
            Dim s() As String = positions(i).Split("/"c)
            Sql("sap", "INSERT INTO NC_PO (AUFNR, VORNR, DOKNR, MATNR, MENGE, ISTAT, NCSTAT) VALUES (@p0, @p1, @p2, '4711', 5, @p3, @p4)", aufnr, CStr(i + 1), aufnr & "_" & i, s(0), s(1))
        Next
    End Sub

    <Test>
    Public Sub Start_BindsTheGridsAndShowsToolsAndPanes()
        Order("A1", "FREI", "FREI", "FREI/FREI")
        Start()
        Assert.That(Table(1).TableName & "," & Table(2).TableName & "," & Table(3).TableName & "," & Table(4).TableName, [Is].EqualTo("Prt,NC_HLB,NC_UPDATE,NC_KO"))
        ' The DataSet behind the grids holds five tables, only four of them bound to grids.
        Assert.That(Table(4).DataSet.Tables.Count, [Is].EqualTo(5))
        Assert.That(Column(Table(4), "AUFNR") & "/" & Column(Table(2), "MATNR"), [Is].EqualTo("A1/4711"))
        ' NC_PO hangs under NC_KO as the second band, which is how View(4, 1) reaches the first
        ' position.
        Assert.That(Grid(4).DisplayLayout.Bands(1).Columns("DOKNR"), [Is].Not.Null, "NC_PO is the next band")
        Assert.That(View(4, 1).Rows(0).Cells("DOKNR").Value, [Is].EqualTo("A1_0"))
        Dim tb As UltraToolbarsManager = Part(_form, "UltraToolbarsManager1")
        Assert.That(String.Join(",", tb.Toolbars(0).Tools.Select(Function(t) t.CustomizedCaption)), [Is].EqualTo("DXF laden F3,Daten laden F5,Status setzen F7,Auftrag hinzufügen F6,Daten speichern F8"))
        Dim dm As UltraDockManager = Part(_form, "UltraDockManager1")
        Assert.That(String.Join(",", dm.ControlPanes.Select(Function(p) p.Text)), [Is].EqualTo("Teile,Bleche,Aktualisierung"))
    End Sub

    <Test>
    Public Sub Start_WithAKeyMissing_ShowsTheErrorBox()
        WriteConfig("CamSapSimulation", "002_CamSapSimulation", "CnnStr", Nothing)
        ' The box opens during Load, so the answer task must be waiting before Start.
        Dim box As Threading.Tasks.Task(Of Boolean) = AnswerBox("Form1_Load")
        Start()
        Assert.That(box.Result, "error box")
        Assert.That(Grid(4).DataSource, [Is].Null, "no data loaded")
    End Sub

    <Test>
    Public Sub DxfLoad_AddsAPartPerNewDrawing()
        Drawings("T1", "T2")
        Start()
        Key("F3")
        ' The second F3 adds nothing, because both drawings already have a part.
        Key("F3")
        Dim t As DataTable = Table(1)
        Assert.That(Column(t, "DIS"), [Is].EqualTo("T1,T2").Or.EqualTo("T2,T1"))
        Dim r As DataRow = t.Rows.Find("T1")
        ' The defaults come from the single sheet row and fixed values: IPT 1, the sheet's MATNR,
        ' text and size, then T, GSONDER and the machine text.
        Assert.That(String.Join("|", r("IPT"), r("MATNR"), r("MAKTX"), r("ZBEZ2"), r("SLTKZ"), r("MODELLART"), r("ARBPL")), [Is].EqualTo("1|4711|Stahl|1000,00x2000,00x1,50|T|GSONDER|TCL3030 S840D"))
        ' RSNUM is only checked to lie in 1..99.
        Assert.That(r("RSNUM"), [Is].InRange(1, 99))
    End Sub

    <Test>
    Public Sub DxfLoad_WithoutSheets_ShowsTheErrorBox()
        Sql("sap", "DELETE FROM NC_HLB")
        Drawings("T1")
        Start()
        Dim box As Threading.Tasks.Task(Of Boolean) = AnswerBox("DxfLoad")
        Key("F3")
        Assert.That(box.Result, "error box")
        Assert.That(Table(1).Rows.Count, [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub DataLoad_ReadsTheTablesAgain()
        Start()
        ' These rows are written after the form has loaded, so they only show up if the button
        ' reloads them.
        Sql("sap", "INSERT INTO NC_HLB VALUES ('4712', '1.4301', '1250x2500x2', 'Edelstahl')")
        Order("A1", "FREI", "FREI", "FREI/FREI", "FREI/EIGP")
        Dim tool As ToolStripItem = _form.Controls.OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.Cast(Of ToolStripItem)).First(Function(i) i.Text = "Daten laden F5")
        ' Clicking the toolbar button with the mouse, instead of pressing F5, tests the button's
        ' own handler.
        Click(tool.Owner, tool.Bounds)
        Assert.That(Column(Table(2), "MATNR"), [Is].EqualTo("4711,4712"))
        Assert.That(Table(4).Rows.Find("A1").GetChildRows("FK_KOPO").Length, [Is].EqualTo(2))
        ' The MATNR value list for the parts grid is rebuilt from the reloaded sheets.
        Assert.That(Grid(1).DisplayLayout.ValueLists("MATNR").ValueListItems, [Is].EqualTo({"4711", "4712"}))
        Assert.That(Grid(4).DisplayLayout.Bands(1).Columns("NCSTAT").ValueList.Key, [Is].EqualTo("PO_NCSTAT"))
        Assert.That(View(4, 1).Visible, "rows expanded")
    End Sub

    <Test>
    Public Sub OrderAdd_AddsAnOrderForTheSelectedParts()
        Drawings("T1", "T2")
        Start()
        Key("F3")
        For Each r As DataGridViewRow In View(1).Rows
            ' The grid's empty add row is left unselected, so only real parts go into the order.
            r.Selected = Not r.IsNewRow
        Next
        Dim first As String = View(1).Rows(0).Cells("DIS").Value
        Key("F6")
        Dim ko As DataRow = Table(4).Rows(0)
        ' A new order gets a 12-digit AUFNR, a KDAUF of KDAUF plus 5 digits, and the fixed values
        ' checked next.
        Assert.That(ko("AUFNR"), Does.Match("^\d{12}$"))
        Assert.That(String.Join("|", ko("MATNR"), ko("ISTAT"), ko("NCSTAT"), ko("MANDT"), ko("ERNAM")), [Is].EqualTo("4711|FREI|FREI|100|SAP"))
        Assert.That(ko("KDAUF"), Does.Match("^KDAUF\d{5}$"))
        Dim po() As DataRow = ko.GetChildRows("FK_KOPO")
        ' Positions follow the grid's row order, each with VORNR and RUECK counting from 1. DOKNR
        ' is the drawing name plus "_" plus IPT in three digits, for example T1_001, and ISTMENGE
        ' starts at 0.
        Assert.That(String.Join(",", po.Select(Function(r) r("VORNR") & "/" & r("RUECK") & "/" & r("DOKNR") & "/" & r("ISTAT") & "/" & r("ISTMENGE"))),
                    [Is].EqualTo("1/1/" & first & "_001/FREI/0,2/2/" & If(first = "T1", "T2", "T1") & "_001/FREI/0"))
        ' Each drawing is copied to SapDxf under its new DOKNR.
        Assert.That(File.ReadAllText(Path.Combine(WorkDir, "SapDxf", "T1_001.dxf")), Does.EndWith("EOF"))
        Assert.That(File.Exists(Path.Combine(WorkDir, "SapDxf", "T2_001.dxf")))
    End Sub

    <Test>
    Public Sub OrderAdd_WithoutPartsDoesNothing_WithoutASelectionTakesTheActiveRow()
        Start()
        ' With no parts, F6 adds no order.
        Key("F6")
        Assert.That(Table(4).Rows.Count, [Is].EqualTo(0))
        Drawings("T1")
        Key("F3")
        ' With nothing selected, the active row is used. IPT 12 gives the suffix "_012".
        Table(1).Rows(0)("IPT") = 12
        Key("F6")
        Assert.That(Column(Table(4).DataSet.Tables("NC_PO"), "DOKNR"), [Is].EqualTo("T1_012"))
    End Sub

    <Test>
    Public Sub DataStatus_MovesEachRowOneStep()
        Order("K1", "RÜCK", "RÜCK")
        Order("K2", "TABG", "FREI")
        Order("K3", "LÖKZ", "LÖKZ", "FREI/FREI")
        Order("K4", "LÖKZ", "FREI")
        Order("K5", "SPER", "RÜCK")
        ' F7 moves each row one step. Headers: RÜCK/RÜCK to TABG, TABG to LÖKZ, LÖKZ/LÖKZ is
        ' removed with its position, and FREI takes its NCSTAT when that is RÜCK, SPER or LÖKZ.
        ' RÜCK/TRÜC goes to FREI, and LÖKZ/FREI, SPER and FREI/EIGP stay. K6's positions:
        ' TRÜC/FREI and TRÜC/EIGP to FREI, FREI/TRÜC to TRÜC, FREI/RÜCK to RÜCK, TRÜC/SPER to
        ' TRÜC.
        Order("K6", "FREI", "EIGP", "TRÜC/FREI", "TRÜC/EIGP", "FREI/TRÜC", "FREI/RÜCK", "TRÜC/SPER")
        Order("K7", "FREI", "RÜCK")
        Order("K8", "FREI", "SPER")
        Order("K9", "FREI", "LÖKZ")
        Order("K0", "RÜCK", "TRÜC")
        Start()
        Key("F7")
        Assert.That(Column(Table(4), "AUFNR"), [Is].EqualTo("K0,K1,K2,K4,K5,K6,K7,K8,K9"))
        Assert.That(Column(Table(4), "ISTAT"), [Is].EqualTo("FREI,TABG,LÖKZ,LÖKZ,SPER,FREI,RÜCK,SPER,LÖKZ"))
        Assert.That(Column(Table(4).DataSet.Tables("NC_PO"), "ISTAT"), [Is].EqualTo("FREI,FREI,TRÜC,RÜCK,TRÜC"))
        Key("F7")
        ' The second step carries the chains on: K9 reached LÖKZ/LÖKZ and is removed, K1 goes from
        ' TABG to LÖKZ and K7 from RÜCK to TABG.
        Assert.That(Column(Table(4), "AUFNR"), [Is].EqualTo("K0,K1,K2,K4,K5,K6,K7,K8"), "K9 arrived at LÖKZ")
        Assert.That(Column(Table(4), "ISTAT"), [Is].EqualTo("FREI,LÖKZ,LÖKZ,LÖKZ,SPER,FREI,TABG,SPER"))
    End Sub

    <Test>
    Public Sub DataSave_WritesTheTablesRunsThePassAndReloads()
        ' NC_UPDATE gets a row with Datum one hour after Update_Datum.
        Sql("sap", "INSERT INTO NC_UPDATE VALUES ('2026-12-14 10:00:00', '2026-12-14 09:00:00')")
        Order("K3", "LÖKZ", "LÖKZ", "FREI/FREI")
        Drawings("T1")
        Start()
        Key("F3")
        Key("F6")
        Key("F7")
        ' F3, F6 and F7 create a new order and drop K3. F8 saves, starts the configured after-save
        ' program (here the CamSapIFace pass), then reloads.
        Key("F8")
        Dim aufnr As String = Value("sap", "SELECT AUFNR FROM NC_KO")
        Assert.That(aufnr, Does.Match("^\d{12}$"), "K3 deleted, the new order saved")
        Assert.That(Value("sap", "SELECT CONCAT(DOKNR, ' ', NCSTAT) FROM NC_PO"), [Is].EqualTo("T1_001 FREI"))
        ' EIGP and the two CAM rows exist only if the pass ran against the saved order and its
        ' part.
        Assert.That(Value("sap", "SELECT NCSTAT FROM NC_KO"), [Is].EqualTo("EIGP"), "the pass ran")
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Data WHERE Filename IN (@p0, 'T1_001')", aufnr), [Is].EqualTo("2"))
        Assert.That(Column(Table(4), "NCSTAT"), [Is].EqualTo("EIGP"), "reloaded")
        Dim up As DataRow = Table(3).Rows(0)
        ' After the pass and reload there is still one NC_UPDATE row, whose end mark equals its
        ' Datum, and whose Datum is newer than the row this test wrote.
        Assert.That(Table(3).Rows.Count & " " & up("Update_Datum").Equals(up("Datum")), [Is].EqualTo("1 True"))
        Assert.That(CDate(up("Datum")), [Is].GreaterThan(#12/15/2026#))
    End Sub

    <Test>
    Public Sub DataSave_KeepsOneUpdateRow_TwiceWithoutAReload()
        ' Points the after-save program at a path with no file, so no pass changes the saved rows.
        WriteConfig("CamSapSimulation", "002_CamSapSimulation", "ProcessAfterSaveData", Path.Combine(WorkDir, "none.exe"))
        Order("A1", "FREI", "FREI", "FREI/FREI", "FREI/FREI")
        Start()
        Key("F8")
        ' With NC_UPDATE empty, saving inserts one row with Datum only.
        Assert.That(Value("sap", "SELECT CONCAT(COUNT(*), ' ', COUNT(Update_Datum)) FROM NC_UPDATE"), [Is].EqualTo("1 0"), "empty table: Datum only")
        Table(2).Rows(0)("MATKL") = "S355"
        ' A changed sheet and a deleted position are both written by a second F8 without a reload
        ' in between, and NC_UPDATE still holds one row.
        Table(4).Rows(0).GetChildRows("FK_KOPO")(1).Delete()
        Key("F8")
        Assert.That(Value("sap", "SELECT MATKL FROM NC_HLB"), [Is].EqualTo("S355"))
        Assert.That(Value("sap", "SELECT COUNT(*) FROM NC_PO"), [Is].EqualTo("1"))
        Sql("sap", "UPDATE NC_UPDATE SET Update_Datum = '2026-12-14 09:00:00'")
        ' After a reload, the saved row carries over the Update_Datum written here.
        Key("F5")
        Key("F8")
        Assert.That(Value("sap", "SELECT CONCAT(COUNT(*), ' ', MAX(Update_Datum)) FROM NC_UPDATE"), [Is].EqualTo("1 2026-12-14 09:00:00"), "filled table: Update_Datum carried over")
    End Sub

    <Test>
    Public Sub DataSave_AfterDataStatus_SkipsTheRowsThatStayAsTheyWere()
        WriteConfig("CamSapSimulation", "002_CamSapSimulation", "ProcessAfterSaveData", Path.Combine(WorkDir, "none.exe"))
        ' After F7, E1 and its FREI/EIGP position keep their values, while E2 and the TRÜC/EIGP
        ' position change to FREI. Saving must not fail on the unchanged rows.
        Order("E1", "FREI", "EIGP", "FREI/EIGP", "TRÜC/EIGP")
        Order("E2", "RÜCK", "EIGP")
        Start()
        Key("F7")
        ' A 5 s wait is enough to show that no DataSave box appears.
        Dim box As Threading.Tasks.Task(Of Boolean) = AnswerBox("DataSave", 5)
        Key("F8")
        Assert.That(box.Result, [Is].False, "no error box")
        Assert.That(Value("sap", "SELECT GROUP_CONCAT(AUFNR, ' ', ISTAT ORDER BY AUFNR) FROM NC_KO"), [Is].EqualTo("E1 FREI,E2 FREI"))
        Assert.That(Value("sap", "SELECT GROUP_CONCAT(ISTAT ORDER BY VORNR) FROM NC_PO"), [Is].EqualTo("FREI,FREI"))
        Assert.That(Value("sap", "SELECT COUNT(Datum) FROM NC_UPDATE"), [Is].EqualTo("1"))
    End Sub

    <Test>
    Public Sub Close_KeepsTheLayout_CtrlAltF4DropsIt()
        Drawings("T1")
        Start()
        Key("F3")
        _form.Location = New Point(40, 50)
        _form.Size = New Size(900, 600)
        View(2).Columns("MATKL").Width = 150
        _form.Close()
        Assert.That(Layouts.All(Function(f) File.Exists(Path.Combine(CfgDir, f))), "layout files")
        ' The parts table is saved as Prt.xml in the temp path, here WorkDir.
        Assert.That(File.ReadAllText(Path.Combine(WorkDir, "Prt.xml")), Does.Contain("<DIS>T1</DIS>"))
        Dim settings As Object = GetType(Form1).Assembly.GetType("CamSapSimulation.My.MySettings").GetProperty("Default").GetValue(Nothing)
        Assert.That(settings.Form1_Location, [Is].EqualTo(New Point(40, 50)))
        Start()
        Assert.That(_form.Location.ToString & " " & _form.Size.ToString, [Is].EqualTo(New Point(40, 50).ToString & " " & New Size(900, 600).ToString))
        Assert.That(View(2).Columns("MATKL").Width, [Is].EqualTo(150))
        Assert.That(Column(Table(1), "DIS"), [Is].EqualTo("T1"))
        ' The toolbar holds its five tools after a restart with a saved layout.
        Assert.That(CType(Part(_form, "UltraToolbarsManager1"), UltraToolbarsManager).Tools.Count, [Is].EqualTo(5))
        ' Turns off the X server's key actions, so ctrl+alt+F4 reaches the window as a key.
        Process.Start("setxkbmap", "-option srvrkeys:none").WaitForExit()
        ' ctrl+alt+F4 closes the form and deletes its layout files, so the next start has the
        ' default column width.
        Key("ctrl+alt+F4")
        Assert.That(_form.IsDisposed, "closed")
        Assert.That(Layouts.Any(Function(f) File.Exists(Path.Combine(CfgDir, f))), [Is].False, "layout files removed")
        Start()
        Assert.That(View(2).Columns("MATKL").Width, [Is].Not.EqualTo(150))
    End Sub

    <Test>
    Public Sub Close_Minimized_KeepsANormalWindow()
        ' Only a window manager minimizes a window.
        Dim wm As Process = Process.Start(New ProcessStartInfo("openbox") With {.UseShellExecute = False})
        Try
            Start()
            _form.Location = New Point(40, 50)
            _form.WindowState = FormWindowState.Minimized
            Pump(1000)
            Assert.That(_form.WindowState, [Is].EqualTo(FormWindowState.Minimized))
            _form.Close()
            Start()
            ' Closing while minimized stores the normal state and the last normal location, so the
            ' next start is Normal at 40,50.
            Assert.That(_form.WindowState.ToString & " " & _form.Location.ToString, [Is].EqualTo("Normal " & New Point(40, 50).ToString))
        Finally
            wm.Kill()
        End Try
    End Sub

    <Test>
    Public Sub RowSelector_CommitsAChangedRow_NotTheEmptyAddRow()
        Start()
        Dim v As DataGridView = View(2)
        v.CurrentCell = v.Rows(0).Cells("MATKL")
        v.Rows(0).Cells("MATKL").Value = "S355"
        Dim row As DataRow = Table(2).Rows(0)
        ' Setting a cell's value leaves a Proposed version on the row until the edit is committed.
        Assert.That(row.HasVersion(DataRowVersion.Proposed), "pending")
        ClickRowSelector(v, 0)
        Assert.That(row.HasVersion(DataRowVersion.Proposed), [Is].False, "committed")
        Assert.That(row("MATKL") & " " & row.RowState.ToString, [Is].EqualTo("S355 Modified"))
        ' Clicking the add row's selector must not create a row, so the table still has one.
        ClickRowSelector(v, v.NewRowIndex)
        Assert.That(Table(2).Rows.Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub Shortcuts_WorkAfterAReload_AndWhileACellIsEdited()
        WriteConfig("CamSapSimulation", "002_CamSapSimulation", "ProcessAfterSaveData", Path.Combine(WorkDir, "none.exe"))
        Drawings("T1")
        Start()
        ' Clicking a cell puts the focus in the grid. The reload then replaces the bound data,
        ' which must not stop F3.
        Click(View(2), View(2).GetCellDisplayRectangle(1, 0, False))
        Key("F5")
        Key("F3")
        Assert.That(Column(Table(1), "DIS"), [Is].EqualTo("T1"), "F3 after F5")
        ' A double click opens the cell for editing, and the keys type "s355". F8 must commit the
        ' open edit before saving, which is why the stored value is lower-case.
        Click(View(2), View(2).GetCellDisplayRectangle(1, 0, False), 2)
        Key("s 3 5 5")
        Key("F8")
        Assert.That(Value("sap", "SELECT MATKL FROM NC_HLB"), [Is].EqualTo("s355"), "F8 while editing")
    End Sub

    Private Sub ClickRowSelector(ByVal v As DataGridView, ByVal rowIndex As Integer)
        ' Column -1 is the row header, the row selector.
        Click(v, v.GetCellDisplayRectangle(-1, rowIndex, False))
    End Sub

    ' A mouse click in the middle of a part of a control.
    Private Sub Click(ByVal c As Control, ByVal r As Rectangle, Optional ByVal clicks As Integer = 1)
        ' The centre of the rectangle is turned into screen coordinates for xdotool. The pump
        ' afterwards lets the form handle the click.
        Dim p As Point = c.PointToScreen(New Point(r.Left + r.Width \ 2, r.Top + r.Height \ 2))
        Process.Start("xdotool", "mousemove " & p.X & " " & p.Y & " click --repeat " & clicks & " 1").WaitForExit()
        Pump(700)
    End Sub
End Class
