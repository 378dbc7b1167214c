Imports MySqlConnector

''' <summary>
''' The test databases camtest and saptest on the project's MariaDB server (db/start.sh), and the
''' programs' shipped config files with the test databases and a work folder put in.
''' </summary>
Public Module Db
    Public ReadOnly Port As String = If(Environment.GetEnvironmentVariable("CAMSAP_DB_PORT"), "3406")
    Public ReadOnly CamCnn As String = "Server=127.0.0.1;Port=" & Port & ";User ID=root;Password=;Database=camtest"
    Public ReadOnly SapCnn As String = "Server=127.0.0.1;Port=" & Port & ";User ID=root;Password=;Database=saptest"
    Public ReadOnly BinDir As String = Path.GetDirectoryName(GetType(Db).Assembly.Location)
    Public ReadOnly RepoDir As String = Path.GetFullPath(Path.Combine(BinDir, "..", "..", "..", "..", ".."))
    Public ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "CamSapTests")

    ''' <summary>Runs SQL with @p0, @p1 ... on "cam" or "sap" and gives the rows it reads.</summary>
    Public Function Sql(ByVal db As String, ByVal text As String, ByVal ParamArray values() As Object) As DataTable
        Using cnn As New MySqlConnection(If(db = "cam", CamCnn, SapCnn))
            cnn.Open()
            Dim cmd As New MySqlCommand(text, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim t As New DataTable
            Using r As MySqlDataReader = cmd.ExecuteReader()
                t.Load(r)
            End Using
            Return t
        End Using
    End Function

    ''' <summary>The first value of the first row, as text ("" for NULL or no row).</summary>
    Public Function Value(ByVal db As String, ByVal text As String, ByVal ParamArray values() As Object) As String
        Dim t As DataTable = Sql(db, text, values)
        Return If(t.Rows.Count = 0, "", t.Rows(0)(0).ToString)
    End Function

    ''' <summary>Empties every table of both test databases and the work folder.</summary>
    Public Sub Reset()
        For Each t As String In {"Machine", "Data", "Electrode", "Extra", "Nest", "NestOrd", "NestPrg", "NestPrgPrt"}
            Sql("cam", "DELETE FROM " & t)
        Next
        For Each t As String In {"NC_UPDATE", "NC_HLB", "NC_KO", "NC_PO", "NC_BL"}
            Sql("sap", "DELETE FROM " & t)
        Next
        If Directory.Exists(WorkDir) Then Directory.Delete(WorkDir, True)
        Directory.CreateDirectory(WorkDir)
    End Sub

    ''' <summary>
    ''' Writes a program's shipped config beside its exe in the test output, with the test
    ''' databases, folders under the work folder and the given keys changed (Nothing removes one).
    ''' </summary>
    Public Sub WriteConfig(ByVal program As String, ByVal folder As String, ByVal ParamArray keyValues() As String)
        Dim x As XDocument = XDocument.Load(Path.Combine(RepoDir, folder, "src", program & "_config.xml"))
        Dim values As New Dictionary(Of String, String) From {
            {"CamCnnStr", CamCnn}, {"SapCnnStr", SapCnn}, {"CnnStr", SapCnn},
            {"SapDirDxf", Path.Combine(WorkDir, "SapDxf")}, {"DirDxf", Path.Combine(WorkDir, "SapDxf")},
            {"DirPrtDxf", Path.Combine(WorkDir, "PrtDxf")}, {"FilePrtXlm", Path.Combine(WorkDir, "Prt.xml")},
            {"ProcessAfterSaveData", Path.Combine(BinDir, "CamSapIFace.exe")}, {"ErrMsgShow", "0"}}
        For i As Integer = 0 To keyValues.Length - 1 Step 2
            values(keyValues(i)) = keyValues(i + 1)
        Next
        For Each kv As KeyValuePair(Of String, String) In values
            Dim e As XElement = x.Root.Element(kv.Key)
            If e Is Nothing Then Continue For
            If kv.Value Is Nothing Then e.Remove() Else e.Value = kv.Value
        Next
        x.Save(Path.Combine(BinDir, program & "_config.xml"))
    End Sub
End Module
