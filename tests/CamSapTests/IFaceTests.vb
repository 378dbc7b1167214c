Imports System.Windows.Forms

''' <summary>CamSapIFace's pass, run as users run it, on rows each test writes.</summary>
<TestFixture>
Public Class IFaceTests
    ''' <summary>
    ''' Folder that the pass records as the TCL3030 machine's PepsDirectory. Part drawings moved
    ''' from SapDxf land here, and the deletion tests put an order's and its programs' job files
    ''' here.
    ''' </summary>
    Private ReadOnly JobDir As String = Path.Combine(WorkDir, "CamSapIFace", "Job")
    ''' <summary>
    ''' Folder that the pass records as the TCL3030 machine's NcDirectory. The deletion tests put NC
    ''' files here to see which of them the pass removes with a deleted order.
    ''' </summary>
    Private ReadOnly NcDir As String = Path.Combine(WorkDir, "CamSapIFace", "Nc")

    <SetUp>
    Public Sub SetUp()
        ' Reset and WriteConfig come first so that every test starts from empty tables and the
        ' stock CamSapIFace config before any rows are written.
        Reset()
        WriteConfig("CamSapIFace", "001_CamSapIFace")
        ' The first value is one hour later than the second, so a pass is already due on the first
        ' start. End_SetsTheEndMark shows the pass copies the first into the second as its end
        ' mark, and tests check the second to see whether a pass finished.
        Sql("sap", "INSERT INTO NC_UPDATE VALUES ('2026-12-15 11:00:00', '2026-12-14 10:00:00')")
        ' Sheet 4711 exists in every test, and Ko and Po use that MATNR, so imported parts and
        ' orders always have a sheet material to refer to.
        Hlb("4711")
    End Sub

    ''' <summary>
    ''' Writes one sheet row. The size string defaults to width x length x thickness with comma
    ''' decimals. Tests pass "1000x2000", which has no thickness, to make the pass fail, and
    ''' "1250X2500x2" to show an upper-case X and a whole-number thickness are accepted.
    ''' </summary>
    Private Sub Hlb(ByVal matnr As String, Optional ByVal groes As String = "1000,00x2000,00x1,50")
        Sql("sap", "INSERT INTO NC_HLB VALUES (@p0, 'S235', @p1, 'Stahl')", matnr, groes)
    End Sub

    ''' <summary>
    ''' Writes an order header for MATNR 4711. istat and ncstat are the two status columns the tests
    ''' vary. mandt defaults to "100"; NewOrder_ shows an order with "200" is left alone by the
    ''' pass.
    ''' </summary>
    Private Sub Ko(ByVal aufnr As String, ByVal istat As String, ByVal ncstat As String, Optional ByVal mandt As String = "100")
        Sql("sap", "INSERT INTO NC_KO VALUES (@p0, '2026-12-20', '4711', @p1, '2026-12-01 08:00:00', @p2, 'MEIER', '2026-12-02 09:30:00', 'KDAUF00042', 'KP0007', @p3, 'FERTH0000000000005')", aufnr, istat, ncstat, mandt)
    End Sub

    Private Sub Po(ByVal aufnr As String, ByVal vornr As String, ByVal doknr As String, Optional ByVal menge As Integer = 10)
        Sql("sap", "INSERT INTO NC_PO VALUES (@p0, @p1, @p2, @p1, '4711', @p3, 'Stahl', '1000x2000', 'T', 'GSONDER', 17, 'FREI', 'FREI', 0, 0, 'TCL3030 S840D')", aufnr, vornr, doknr, menge)
    End Sub

    ' What the CAM system writes when it nests a part of an order into a program.
    Private Sub Nested(ByVal prg As String, ByVal ord As String, ByVal prt As String, ByVal sum As Integer, Optional ByVal waste As Integer = 0, Optional ByVal status As Integer = 1)
        ' INSERT IGNORE lets a program that nests several parts, or is called again, keep a single
        ' Data and Nest row. Released starts at 1, and LockedOrder_ checks it drops to 0.
        Sql("cam", "INSERT IGNORE INTO Data (Filename, Machine, DataType, Released) VALUES (@p0, 'TCL3030', 3, 1)", prg)
        ' status defaults to 1. NcBl_ passes 0 for PRG9 to show such a program is not reported to
        ' NC_BL.
        Sql("cam", "INSERT IGNORE INTO Nest (Filename, NestStatus) VALUES (@p0, @p1)", prg, status)
        Sql("cam", "INSERT INTO NestPrg VALUES (@p0, @p1, '4711', @p2)", prg, prt, sum)
        ' One row per program and part, carrying the nested sum and the waste. The pass reads
        ' these when it fills NC_BL, one row per program.
        Sql("cam", "INSERT INTO NestPrgPrt VALUES (@p0, @p1, @p2, @p3, @p4)", prg, prt, ord, sum, waste)
    End Sub

    Private Sub Progress(ByVal ord As String, ByVal prt As String, ByVal prgCount As Integer, ByVal proCount As Integer, Optional ByVal waste As Integer = 0)
        ' Only an UPDATE, so the NestOrd row must already exist. Every caller first runs a pass
        ' that imports the order and creates it.
        Sql("cam", "UPDATE NestOrd SET OrdPrtPrgCount = @p2, OrdPrtProCount = @p3, OrdPrtWaste = @p4 WHERE OrdFilename = @p0 AND OrdPrtFilename = @p1", ord, prt, prgCount, proCount, waste)
    End Sub

    Private Function KoStat(ByVal aufnr As String) As String
        Return Value("sap", "SELECT NCSTAT FROM NC_KO WHERE AUFNR = @p0", aufnr)
    End Function

    Private Function PoRow(ByVal aufnr As String, ByVal doknr As String) As String
        ' Rows(0) throws when the position is missing. Callers always ask for a position written
        ' by Po.
        Dim r As DataRow = Sql("sap", "SELECT NCSTAT, ISTMENGE, AUSSCHUSS FROM NC_PO WHERE AUFNR = @p0 AND DOKNR = @p1", aufnr, doknr).Rows(0)
        ' Gives "NCSTAT ISTMENGE AUSSCHUSS", for example "RÜCK 10 1".
        Return r(0) & " " & r(1) & " " & r(2)
    End Function

    Private Function Bl(ByVal aufnr As String) As String
        ' Ordered by ZKRIT, which holds the program name, so the result reads "PRG1 …; PRG2 …"
        ' whatever order the rows were written in.
        Dim t As DataTable = Sql("sap", "SELECT ZKRIT, NCSTAT, VBMENGE, AUSSCHUSS, MATNR FROM NC_BL WHERE AUFNR = @p0 ORDER BY ZKRIT", aufnr)
        Return String.Join("; ", t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    <Test>
    Public Sub Start_ShowsTitleRunsThePassAndSetsTheEndMark()
        ' The form runs in this process, so My.Application.Info is pointed at the CamSapIFace
        ' assembly first.
        AsProgram(GetType(CamSapIFace.frmMain).Assembly)
        Dim f As New CamSapIFace.frmMain
        f.Show()
        Assert.That(f.Text, [Is].EqualTo("CAM - SAP Schnittstelle"))
        ' Showing the form starts the pass, and the form closes itself when it ends. Pumping
        ' messages for up to 60 s lets that happen on this thread.
        Dim until As Date = Now.AddSeconds(60)
        Do While f.Visible And Now < until
            Application.DoEvents()
        Loop
        Assert.That(f.Visible, [Is].False, "the form closes by itself")
        Assert.That(Part(f, "ProgressBar1").Value, [Is].EqualTo(5))
        Assert.That(Part(f, "ProgressBar2").Value, [Is].EqualTo(100))
        ' The sheet from SetUp arrives in CAM as a DataType 4 row named by its MATNR.
        Assert.That(Value("cam", "SELECT Filename FROM Data WHERE DataType = 4"), [Is].EqualTo("4711"))
    End Sub

    <Test>
    Public Sub End_SetsTheEndMarkAndCloses_AndTheNextStartRunsNoPassUntilANewDate()
        ' After this first pass the end mark holds Datum, one hour after SetUp's value because
        ' RunPass adds that hour.
        RunPass()
        Assert.That(Value("sap", "SELECT Update_Datum FROM NC_UPDATE"), [Is].EqualTo("12/15/2026 12:00:00"))
        Hlb("4712")
        ' Datum is unchanged since the last pass, so this start finds nothing new and must not
        ' import sheet 4712.
        Using p As Process = StartPass()
            Assert.That(p.WaitForExit(60000), "closed by itself")
        End Using
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Data WHERE Filename = '4712'"), [Is].EqualTo("0"), "done already")
        ' RunPass moves Datum on by an hour, so this pass runs and brings 4712 across.
        RunPass()
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Data WHERE Filename = '4712'"), [Is].EqualTo("1"), "new date")
    End Sub

    <Test>
    Public Sub Start_WithAKeyMissing_ShowsTheErrorBoxAndRunsNoPass()
        ' Drops the SapMandt key from the config file.
        WriteConfig("CamSapIFace", "001_CamSapIFace", "SapMandt", Nothing)
        Using p As Process = StartPass()
            ' The box is titled after the load handler, and it stays open until answered, so the
            ' process is killed rather than waited for.
            Dim box As String = WaitForWindow("frmMain_Load")
            p.Kill()
            Assert.That(box, [Is].Not.Empty, "error box")
        End Using
        ' The end mark keeps SetUp's older day, and CAM has no Machine rows, so no part of the
        ' pass ran.
        Assert.That(Value("sap", "SELECT Update_Datum FROM NC_UPDATE"), Does.StartWith("12/14/2026"))
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Machine"), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub Errors_AreLoggedAndShownAndTheFormCloses()
        ' A size with no thickness part makes ShtUpdate index past the end of its split, which is
        ' the logged message checked below.
        Hlb("4712", "1000x2000")
        WriteConfig("CamSapIFace", "001_CamSapIFace", "LogWrite", "1", "ErrMsgShow", "1")
        Using p As Process = StartPass()
            Dim box As String = WaitForWindow("^CamSapIFace$")
            Assert.That(box, [Is].Not.Empty, "error box")
            ' StartPass points TMPDIR at WorkDir, so the log lands there, named with a 14-digit
            ' time stamp.
            Dim logs() As String = Directory.GetFiles(WorkDir, "CamSapIFace_*.log")
            Assert.That(logs.Length, [Is].EqualTo(1))
            Assert.That(Path.GetFileName(logs(0)), Does.Match("^CamSapIFace_\d{14}\.log$"))
            Assert.That(File.ReadAllText(logs(0)), Does.Contain("ShtUpdate").And.Contain("Index was outside the bounds"))
            ' Answering the box lets the form go on to close.
            PressKey(box, "Return")
            Assert.That(p.WaitForExit(30000), "the form closes after the box")
        End Using
        Assert.That(Value("sap", "SELECT Update_Datum FROM NC_UPDATE"), Does.StartWith("12/14/2026"), "no end mark")
    End Sub

    <Test>
    Public Sub Sheets_AreCreatedLockedAndUnlocked()
        ' Upper-case X and a thickness of "2". MaterialFormat below comes out as "1250x2500".
        Hlb("4799", "1250X2500x2")
        RunPass()
        ' Both sheets share a single TAFEL machine row.
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Machine WHERE Machine = 'TAFEL'"), [Is].EqualTo("1"))
        Dim d As DataRow = Sql("cam", "SELECT Material, MaterialFormat, MaterialThickness, Name, DataArchive, Machine FROM Data WHERE Filename = '4711' AND DataType = 4").Rows(0)
        ' "1,50" becomes 1.5 in MaterialThickness and in the thickness part of Name, while
        ' MaterialFormat keeps its commas.
        Assert.That(String.Join("|", d.ItemArray), [Is].EqualTo("S235|1000,00x2000,00|1.5|4711 S235 1000,00x2000,00x1.5|1|TAFEL"))
        Assert.That(Value("cam", "SELECT MaterialFormat FROM Data WHERE Filename = '4799'"), [Is].EqualTo("1250x2500"))
        ' 2 means both sheets got Electrode, Extra and Nest rows, with NestStatus 0.
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Electrode e JOIN Extra x USING (Filename) JOIN Nest n USING (Filename) WHERE n.NestStatus = 0"), [Is].EqualTo("2"))
        Dim state As Func(Of String) = Function() Value("cam", "SELECT CONCAT(DataArchive, '/', NestStatus) FROM Data JOIN Nest USING (Filename) WHERE Filename = '4799'")
        ' A sheet that disappears from NC_HLB is locked in CAM (DataArchive 0, NestStatus 2)
        ' rather than deleted. A second pass leaves it so.
        Sql("sap", "DELETE FROM NC_HLB WHERE MATNR = '4799'")
        RunPass()
        Assert.That(state(), [Is].EqualTo("0/2"), "locked")
        RunPass()
        Assert.That(state(), [Is].EqualTo("0/2"), "locked twice")
        ' Writing the row again unlocks it back to 1/0, and repeating the pass changes nothing.
        Hlb("4799", "1250X2500x2")
        RunPass()
        Assert.That(state(), [Is].EqualTo("1/0"), "unlocked")
        RunPass()
        Assert.That(state(), [Is].EqualTo("1/0"), "unlocked twice")
        Assert.That(Value("cam", "SELECT CONCAT(DataArchive, '/', NestStatus) FROM Data JOIN Nest USING (Filename) WHERE Filename = '4711'"), [Is].EqualTo("1/0"))
    End Sub

    <Test>
    Public Sub Machines_ThePartMachineIsCreatedWithItsFolders()
        RunPass()
        Dim m As DataRow = Sql("cam", "SELECT PepsDirectory, NcDirectory FROM Machine WHERE Machine = 'TCL3030'").Rows(0)
        ' Compared as literal strings, so the stored separators must match exactly.
        Assert.That(m(0), [Is].EqualTo(WorkDir & "/CamSapIFace\Job"))
        Assert.That(m(1), [Is].EqualTo(WorkDir & "/CamSapIFace\Nc"))
    End Sub

    <Test>
    Public Sub NewOrder_BringsItsPartsDrawingsAndOrderAcross()
        Ko("A1", "FREI", "FREI")
        Po("A1", "1", "P100", 7)
        Po("A1", "2", "P200")
        ' X1 has another MANDT and X2 has ISTAT RÜCK; the pass imports neither, nor X1's position
        ' P900.
        Ko("X1", "FREI", "FREI", "200")
        Ko("X2", "RÜCK", "FREI")
        Po("X1", "1", "P900")
        ' P200 already exists in CAM with NestStatus 4, which is why its position ends up SPER
        ' below while P100 stays FREI.
        Sql("cam", "INSERT INTO Data (Filename, Machine, DataType) VALUES ('P200', 'TCL3030', 0)")
        Sql("cam", "INSERT INTO Nest (Filename, NestStatus) VALUES ('P200', 4)")
        Directory.CreateDirectory(Path.Combine(WorkDir, "SapDxf"))
        ' A drawing waiting under the position's DOKNR. The pass moves it into JobDir.
        File.WriteAllText(Path.Combine(WorkDir, "SapDxf", "P100.dxf"), "0" & vbLf & "EOF")
        RunPass()
        Dim prt As DataRow = Sql("cam", "SELECT DataType, Machine, Material, MaterialFormat, MaterialThickness, Name, Author, x.Long01, x.Text04, n.NestRotation FROM Data JOIN Extra x USING (Filename) JOIN Nest n USING (Filename) JOIN Electrode USING (Filename) WHERE Filename = 'P100'").Rows(0)
        ' Traced for P100: DataType 0, the machine is the first word of the position's last
        ' column, material and sizes come from sheet 4711, Name comes from the position's size
        ' column, Author from the header, 17 goes to Long01, the header's last column goes to
        ' Text04, and NestRotation is 90.
        Assert.That(String.Join("|", prt.ItemArray), [Is].EqualTo("0|TCL3030|S235|1000,00x2000,00|1.5|1000x2000|MEIER|17|FERTH0000000000005|90"))
        Assert.That(File.ReadAllText(Path.Combine(JobDir, "P100.dxf")), Does.EndWith("EOF"))
        Assert.That(File.Exists(Path.Combine(WorkDir, "SapDxf", "P100.dxf")), [Is].False, "moved")
        Dim ord As DataRow = Sql("cam", "SELECT DataType, Machine, ProjectNumber, x.Date01, x.Date02, x.Text01, x.Text02, x.Text03 FROM Data JOIN Extra x USING (Filename) JOIN Nest USING (Filename) WHERE Filename = 'A1'").Rows(0)
        ' The order becomes a DataType 1 row on machine AUFTRAG, with ProjectNumber from MATNR,
        ' the due date and the header's first time stamp as dates, and KDAUF, the KP value and
        ' MANDT as texts.
        Assert.That(String.Join("|", ord.ItemArray), [Is].EqualTo("1|AUFTRAG|4711|12/20/2026 00:00:00|12/01/2026 08:00:00|KDAUF00042|KP0007|100"))
        ' OrdPrtCount is each position's MENGE: 7 from Po and 10 by default.
        Assert.That(Value("cam", "SELECT GROUP_CONCAT(OrdPrtFilename, '=', OrdPrtCount, ':', OrdPrtMaterial ORDER BY 1) FROM NestOrd WHERE OrdFilename = 'A1'"), [Is].EqualTo("P100=7:S235,P200=10:S235"))
        Assert.That(KoStat("A1"), [Is].EqualTo("EIGP"))
        Assert.That(Value("sap", "SELECT GROUP_CONCAT(NCSTAT ORDER BY VORNR) FROM NC_PO WHERE AUFNR = 'A1'"), [Is].EqualTo("FREI,SPER"), "P200 is nested elsewhere")
        Assert.That(KoStat("X1") & KoStat("X2"), [Is].EqualTo("FREIFREI"), "outside the filter")
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Data WHERE Filename IN ('X1', 'X2', 'P900')"), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub KnownOrder_ReportsTheNestingProgress()
        Ko("A1", "FREI", "FREI")
        Po("A1", "1", "P100")
        Po("A1", "2", "P200", 5)
        ' The first pass imports A1. Its NestOrd rows exist from here on, so Nested and Progress
        ' can refer to them.
        RunPass()
        Nested("PRG1", "A1", "P100", 6, 1)
        Nested("PRG2", "A1", "P100", 4)
        Progress("A1", "P100", 10, 10, 1)
        RunPass()
        ' P100 is fully done, with 10 of 10 produced and 1 wasted, so its position is RÜCK 10 1.
        ' P200 was never nested and stays EIGP.
        Assert.That(PoRow("A1", "P100"), [Is].EqualTo("RÜCK 10 1"))
        Assert.That(PoRow("A1", "P200"), [Is].EqualTo("EIGP 0 0"))
        ' One NC_BL row per program, each with its own sum and waste (6 and 1, 4 and 0).
        Assert.That(Bl("A1"), Does.Match("^PRG1 (RÜCK|TRÜC) 6 1 4711; PRG2 (RÜCK|TRÜC) 4 0 4711$"))
        ' With one of two positions finished, the header goes to TRÜC.
        Assert.That(KoStat("A1"), [Is].EqualTo("TRÜC"))
    End Sub

    <Test>
    Public Sub OrderStatus_FollowsItsParts()
        ' Per order, the second and third values are the programmed and produced counts against
        ' MENGE 10. 0/0 stays EIGP. 8/8 and 12/8 give TRÜC with 8 produced. 12/12 gives RÜCK,
        ' because the produced count reaches the ordered 10.
        Dim cases(,) As Integer = {{10, 0, 0}, {10, 8, 8}, {10, 12, 8}, {10, 12, 12}}
        For i As Integer = 0 To 3
            Ko("B" & i, "FREI", "FREI")
            Po("B" & i, "1", "Q" & i)
        Next
        Ko("B4", "FREI", "FREI")
        Po("B4", "1", "Q4")
        RunPass()
        For i As Integer = 0 To 3
            Progress("B" & i, "Q" & i, cases(i, 1), cases(i, 2))
        Next
        ' Only the order's own Nest row gets status 2 here.
        Sql("cam", "UPDATE Nest SET NestStatus = 2 WHERE Filename = 'B4'")
        RunPass()
        Assert.That(PoRow("B0", "Q0") & "," & PoRow("B1", "Q1") & "," & PoRow("B2", "Q2") & "," & PoRow("B3", "Q3"), [Is].EqualTo("EIGP 0 0,TRÜC 8 0,TRÜC 8 0,RÜCK 12 0"))
        Assert.That(KoStat("B0") & "," & KoStat("B1") & "," & KoStat("B2") & "," & KoStat("B3"), [Is].EqualTo("EIGP,TRÜC,TRÜC,RÜCK"))
        Assert.That(KoStat("B4"), [Is].EqualTo("SPER"), "the order's Nest row has bit 2")
    End Sub

    <Test>
    Public Sub NcBl_EachProgramOnce_RueckThenTruec()
        Ko("A1", "FREI", "FREI")
        Po("A1", "1", "P100")
        Po("A1", "2", "P200")
        RunPass()
        Nested("PRG1", "A1", "P100", 6)
        Nested("PRG2", "A1", "P100", 4)
        ' PRG8 has a sum of 0 and PRG9 has NestStatus 0; the first report below leaves both out.
        Nested("PRG8", "A1", "P100", 0)
        Nested("PRG9", "A1", "P100", 5, 0, 0)
        Progress("A1", "P100", 10, 10)
        RunPass()
        Dim first As String = Bl("A1")
        Assert.That(first, Does.Match("^PRG1 (RÜCK|TRÜC) 6 0 4711; PRG2 (RÜCK|TRÜC) 4 0 4711$"))
        ' Of the two programs reported together, one is RÜCK and the other TRÜC. The regex above
        ' allows either order.
        Assert.That(first, Does.Contain("RÜCK").And.Contain("TRÜC"))
        Assert.That(KoStat("A1"), [Is].EqualTo("TRÜC"), "P200 is not nested yet")
        Nested("PRG3", "A1", "P100", 2)
        RunPass()
        ' The earlier rows stay as they were and the new program is appended once, so a program is
        ' reported only on the first pass that sees it.
        Assert.That(Bl("A1"), [Is].EqualTo(first & "; PRG3 RÜCK 2 0 4711"))
    End Sub

    <Test>
    Public Sub LockedOrder_IsLockedInCamAfterItsProgress()
        ' L1 is locked before CAM ever knew it, and the pass marks it LÖKZ.
        Ko("L1", "SPER", "FREI")
        Ko("L2", "FREI", "FREI")
        Po("L2", "1", "P100")
        RunPass()
        Assert.That(KoStat("L1"), [Is].EqualTo("LÖKZ"), "unknown to CAM")
        Nested("PRG1", "L2", "P100", 3)
        Progress("L2", "P100", 3, 3)
        ' L2 is locked after its progress exists. The pass still reports 3 of 10 as TRÜC, then
        ' locks the order's Nest row (2) and its program's (3), unreleases the program and sets
        ' the header SPER.
        Sql("sap", "UPDATE NC_KO SET ISTAT = 'SPER' WHERE AUFNR = 'L2'")
        RunPass()
        Assert.That(PoRow("L2", "P100"), [Is].EqualTo("TRÜC 3 0"))
        Assert.That(Bl("L2"), [Is].EqualTo("PRG1 TRÜC 3 0 4711"))
        Assert.That(Value("cam", "SELECT GROUP_CONCAT(Filename, '=', NestStatus ORDER BY 1) FROM Nest WHERE Filename IN ('L2', 'PRG1')"), [Is].EqualTo("L2=2,PRG1=3"))
        Assert.That(Value("cam", "SELECT Released FROM Data WHERE Filename = 'PRG1'"), [Is].EqualTo("0"))
        Assert.That(KoStat("L2"), [Is].EqualTo("SPER"))
    End Sub

    <Test>
    Public Sub DeletedOrder_RemovesItsFilesAndPrograms()
        Ko("D1", "LÖKZ", "FREI")
        Ko("D2", "FREI", "FREI")
        Po("D2", "1", "P100")
        Ko("D3", "FREI", "FREI")
        Po("D3", "1", "P300")
        RunPass()
        Assert.That(KoStat("D1"), [Is].EqualTo("LÖKZ"), "unknown to CAM")
        Nested("PRG2", "D2", "P100", 3)
        Nested("PRG3", "D3", "P300", 3)
        Directory.CreateDirectory(JobDir)
        Directory.CreateDirectory(NcDir)
        ' Files named after D2 or its program PRG2 go, whatever their extension. D20.vdm only
        ' shares the prefix, and PRG3.vdm belongs to D3, so both stay.
        For Each f As String In {Path.Combine(JobDir, "D2.vdm"), Path.Combine(NcDir, "D2.txt"), Path.Combine(JobDir, "PRG2.vdm"), Path.Combine(NcDir, "PRG2.set"), Path.Combine(JobDir, "D20.vdm"), Path.Combine(JobDir, "PRG3.vdm")}
            File.WriteAllText(f, "")
        Next
        Sql("sap", "UPDATE NC_KO SET ISTAT = 'LÖKZ' WHERE AUFNR = 'D2'")
        RunPass()
        Assert.That(KoStat("D2"), [Is].EqualTo("LÖKZ"))
        Assert.That(Value("cam", "SELECT GROUP_CONCAT(Filename ORDER BY 1) FROM Data WHERE Filename LIKE 'D%' OR Filename LIKE 'PRG%'"), [Is].EqualTo("D3,PRG3"))
        ' Only non-dxf files are compared, so part drawings moved into JobDir by the passes don't
        ' count.
        Dim left As IEnumerable(Of String) = Directory.GetFiles(JobDir).Concat(Directory.GetFiles(NcDir)).Select(Function(f) Path.GetFileName(f)).Where(Function(f) Not f.EndsWith(".dxf")).OrderBy(Function(f) f)
        Assert.That(String.Join(",", left), [Is].EqualTo("D20.vdm,PRG3.vdm"))
    End Sub

    <Test>
    Public Sub DeletedOrder_WithAStarInItsName_DeletesNoFiles()
        Ko("D*", "FREI", "FREI")
        Po("D*", "1", "P100")
        RunPass()
        Directory.CreateDirectory(JobDir)
        ' A file a wildcard "D*" would match. It survives, while the order's Data row is removed.
        File.WriteAllText(Path.Combine(JobDir, "DX.vdm"), "")
        Sql("sap", "UPDATE NC_KO SET ISTAT = 'LÖKZ' WHERE AUFNR = 'D*'")
        RunPass()
        Assert.That(KoStat("D*"), [Is].EqualTo("LÖKZ"))
        Assert.That(Value("cam", "SELECT COUNT(*) FROM Data WHERE Filename = 'D*'"), [Is].EqualTo("0"))
        Assert.That(File.Exists(Path.Combine(JobDir, "DX.vdm")), "DX.vdm stays")
    End Sub
End Class
