' Runs one unattended synchronisation between the Cam tables and the NC_* tables, both reached
' through System.Data.OracleClient, and then closes the form. frmMain_Load copies the XML
' configuration into fields and starts a 1 ms timer. The tick opens both connections and checks
' NC_UPDATE through SapUpdateStart; only if a run is pending does it call ShtUpdate, MachineUpdate
' and OrdUpdate in that order, and then SapUpdateEnd. Lookups share case-insensitive hashtables
' keyed by Filename: sheets use MATNR, parts DOKNR and orders AUFNR. Each write helper commits its
' own transaction or rolls back and rethrows, so one exception ends the run and is logged by the
' tick handler.
Imports System.Data.OracleClient
Imports System.IO
Imports System.Xml
Imports System.Reflection

Public Class frmMain
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    'Member
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    '4	Sht	Blech CAD-Szene
    '0	Prt	Einzelteil oder Datei
    '3	Prg	NC-Programm
    '2	Asm	Baugruppe
    '1	Ord	Auftrag
    Private Enum _enumDatatype
        ''' <summary>
        ''' These values are written to and compared with the DataType or Datatype column of Data
        ''' and the OrdDataType column of NestOrd. Sht (4) selects sheet records in CamShtGet, Prt
        ''' (0) tags parts and their NestOrd rows, and Ord (1) tags orders. The literal 3 in
        ''' CamOrdDelete's query equals Prg.
        ''' </summary>
        Prt = 0
        Ord = 1
        Asm = 2
        Prg = 3
        Sht = 4
    End Enum
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private NotInheritable Class _enumKoISTAT
        ''' <summary>
        ''' These string constants are compared with the ISTAT column of NC_KO, both in OrdUpdate's
        ''' query and in its Select Case. Each is four characters long, matching the VarChar(4)
        ''' parameters they are bound to. TAGB only appears in the query's exclusion list, and no
        ''' Select Case branch handles it.
        ''' </summary>
        Public Const FREI = "FREI"
        Public Const SPER = "SPER"
        Public Const RUECK = "RÜCK"
        Public Const TAGB = "TAGB"
        Public Const LOESC = "LÖKZ"
    End Class
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private NotInheritable Class _enumPoISTAT
        Public Const FREI = "FREI"
        Public Const TRUEC = "TRÜC"
        Public Const RUECK = "RÜCK"
    End Class
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private NotInheritable Class _enumKoNCSTAT
        ''' <summary>
        ''' These statuses are written back to NC_KO.NCSTAT through SapKoNcstatSet. CamOrdAdd writes
        ''' EIGP, CamOrdUpdate writes EIGP, TRÜC or RÜCK from the part progress, CamOrdLocked writes
        ''' SPER, and the LÖKZ branch of OrdUpdate writes LÖKZ. RÜCK, SPER and LÖKZ also appear in
        ''' OrdUpdate's query, so orders that have reached them are no longer selected.
        ''' </summary>
        Public Const FREI = "FREI"
        Public Const EIGP = "EIGP"
        Public Const TRUEC = "TRÜC"
        Public Const RUECK = "RÜCK"
        Public Const SPER = "SPER"
        Public Const LOESC = "LÖKZ"
    End Class
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private NotInheritable Class _enumPoNCSTAT
        ''' <summary>
        ''' These are the per-part statuses written to NC_PO.NCSTAT. SapKoPoBLSet receives EIGP,
        ''' TRÜC or RÜCK from CamOrdUpdate's count comparison. SapPoNcstatSet writes SPER when the
        ''' part's NestStatus has bit 4 set.
        ''' </summary>
        Public Const FREI = "FREI"
        Public Const EIGP = "EIGP"
        Public Const TRUEC = "TRÜC"
        Public Const RUECK = "RÜCK"
        Public Const SPER = "SPER"
    End Class
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private NotInheritable Class _enumBlNCSTAT
        ''' <summary>
        ''' These are the two statuses that SapKoPoBLSet gives new NC_BL rows. Their texts equal the
        ''' TRÜC and RÜCK members of _enumPoNCSTAT, and SapKoPoBLSet relies on that when it compares
        ''' the NC_PO status it was given against _enumBlNCSTAT.RUECK.
        ''' </summary>
        Public Const TRUEC = "TRÜC"
        Public Const RUECK = "RÜCK"
    End Class
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private _intErrMsgShow As Integer = 0
    ''' <summary>
    ''' This is True when the LogWrite setting is nonzero. Its only effect is that frmMain_Load
    ''' fills _strLogFile; with an empty _strLogFile, LogWrite returns before writing or showing
    ''' anything.
    ''' </summary>
    Private _bolLogWrite As Boolean = False
    Private _strLogFile As String = ""

    ''' <summary>
    ''' Both strings are read from the configuration and used in Timer1_Tick. The Cam connection
    ''' serves Machine, Data, Nest, NcData, NestOrd and the related tables; the Sap connection
    ''' serves NC_UPDATE, NC_HLB, NC_KO, NC_PO and NC_BL.
    ''' </summary>
    Private _strCamCnnStr As String = ""
    Private _strSapCnnStr As String = ""

    ''' <summary>
    ''' CamOrdPrtAdd looks in this folder for &lt;DOKNR&gt;.dxf files and moves each one it finds
    ''' into the part machine's job folder.
    ''' </summary>
    Private _strSapDirDxf As String = ""

    ''' <summary>
    ''' These are the machine names and DataArchive values given to new records. The Sht values are
    ''' used for sheets in ShtUpdate and CamShtAdd, the Ord values for orders in CamOrdAdd, and the
    ''' Prt values for parts in CamPrtAdd.
    ''' </summary>
    Private _strCamShtMachine As String = ""
    Private _intCamShtDataArchive As Integer = 0
    Private _strCamOrdMachine As String = ""
    Private _intCamOrdDataArchive As Integer = 0
    Private _strCamPrtMachine As String = ""
    ''' <summary>
    ''' CamPrtAdd writes this value into Nest.NestRotation for every new part. Sheets and orders are
    ''' created without a rotation.
    ''' </summary>
    Private _intCamPrtNestRotation As Integer = 0
    Private _intCamPrtDataArchive As Integer = 0
    ''' <summary>
    ''' This value is bound as the VarChar(3) parameter :pMANDT, so OrdUpdate reads only the NC_KO
    ''' rows that carry this client value.
    ''' </summary>
    Private _strSapMandt As String = ""

    ''' <summary>
    ''' Timer1_Tick creates and opens both connections and sets them back to Nothing after the run.
    ''' Every database helper uses these fields directly, so the helpers work only while the tick
    ''' handler holds the connections open.
    ''' </summary>
    Private _objCamConnection As OracleConnection = Nothing
    Private _objSapConnection As OracleConnection = Nothing

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
        Catch ex As Exception
            Dim objType As Type = MethodInfo.GetCurrentMethod().DeclaringType
            Dim strMsg As String = objType.FullName & " / " & MethodInfo.GetCurrentMethod().Name & " / " & objType.Assembly.Location & vbNewLine & ex.Message & vbNewLine & ex.StackTrace
            LogWrite(strMsg)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The configuration is read before anything else. If a key is missing, .ToString on
            ' Nothing throws and the catch shows a message box. The timer is then never started,
            ' so no synchronisation runs and the form stays open.
            Dim hstXmlCfg As Hashtable = ReadXmlCfgToHashTable()
            _intErrMsgShow = Val(hstXmlCfg("ErrMsgShow"))                                               'Fehlermeldung anzeigen (0=aus;1=MsgBox;2=ShellExecute)
            _bolLogWrite = Val(hstXmlCfg("LogWrite")) <> 0                                              'Nachrichten protokollieren
            If _bolLogWrite Then                                                                        'Logdatei erstellen
                ' The name is the temp folder, the assembly name, an underscore and a 14-digit
                ' local timestamp: the year, then month, day, hour, minute and second, each padded
                ' to two digits. Each run therefore gets its own file. Runs started in the same
                ' second share one file, because StreamWriter opens it in append mode.
                _strLogFile = Path.GetTempPath() & My.Application.Info.AssemblyName & "_" & Now.Year.ToString & Now.Month.ToString.PadLeft(2, "0"c) & Now.Day.ToString.PadLeft(2, "0"c) & Now.Hour.ToString.PadLeft(2, "0"c) & Now.Minute.ToString.PadLeft(2, "0"c) & Now.Second.ToString.PadLeft(2, "0"c) & ".log"
            End If

            ' Both connection strings are kept as plain text in fields. They are used only when
            ' Timer1_Tick opens the connections.
            _strCamCnnStr = hstXmlCfg("CamCnnStr").ToString                                             'CAM - Connection-String
            _strSapCnnStr = hstXmlCfg("SapCnnStr").ToString                                             'SAP - Connection-String

            ' The DXF folder goes through clsCom.PathReplacePlaceholder, as the machine folders do
            ' in CamMachineGet. Both ends of the file move in CamOrdPrtAdd are therefore resolved
            ' the same way.
            _strSapDirDxf = clsCom.PathReplacePlaceholder(hstXmlCfg("SapDirDxf").ToString)              'SAP - Verzeichnis für DXF-Dateien

            _strCamShtMachine = hstXmlCfg("CamShtMachine").ToString                                     'Tafelbearbeitung: CAM - Name der Schnittmaschine
            _intCamShtDataArchive = Val(hstXmlCfg("CamShtDataArchive").ToString)                        'Tafelbearbeitung: Datenarchiv

            _strCamOrdMachine = hstXmlCfg("CamOrdMachine").ToString                                     'Auftragsbearbeitung: CAM - Name der Schnittmaschine
            _intCamOrdDataArchive = Val(hstXmlCfg("CamOrdDataArchive").ToString)                        'Auftragsbearbeitung: Datenarchiv

            _strCamPrtMachine = hstXmlCfg("CamPrtMachine").ToString                                     'Teilebearbeitung: CAM - Name der Schnittmaschine
            ' Val returns a Double, and only this value is explicitly converted with CInt. A
            ' setting of 90.6, for example, is stored as 91.
            _intCamPrtNestRotation = CInt(Val(hstXmlCfg("CamPrtNestRotation").ToString))                'Teilebearbeitung: Winkeldrehung
            _intCamPrtDataArchive = Val(hstXmlCfg("CamPrtDataArchive").ToString)                        'Teilebearbeitung: Datenarchiv

            _strSapMandt = hstXmlCfg("SapMandt").ToString                                               'SAP - Mandant

            'Titel
            Me.Text = My.Resources.frmMain_Text

            ' Moving the work into a 1 ms timer lets Load finish and the form appear before the
            ' blocking database calls run on the UI thread. Calling Stop before setting Interval
            ' resets any earlier start.
            With Me.Timer1                                                                              'Starte Timer
                .Stop()
                .Interval = 1
                .Start()
            End With

        Catch ex As Exception
            Dim objType As Type = MethodInfo.GetCurrentMethod().DeclaringType
            ' A failure here is shown in a message box because LogWrite depends on _strLogFile,
            ' which may not be assigned yet when the exception occurs.
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, objType.FullName & " / " & MethodInfo.GetCurrentMethod().Name & " / " & objType.Assembly.Location)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub LogWrite(ByVal strText As String)
        Dim objStreamWriter As StreamWriter
        Try
            ' LogWrite appends a line of 100 dashes, the current time in the universal sortable
            ' "u" format and the text. Without a log file it returns here, so nothing is written
            ' and no message box is shown either. An error while writing is shown in a message box
            ' from this method's catch instead of going through LogWrite again.
            If _strLogFile.Length = 0 Then
                Exit Sub
            End If
            objStreamWriter = New StreamWriter(_strLogFile, True)
            With objStreamWriter
                .WriteLine(New String("-"c, 100))
                .WriteLine(Format(Now, "u"))
                .WriteLine(strText)
                .Close()
            End With
            If (_intErrMsgShow = 1) Then
                MsgBox(strText, MsgBoxStyle.Critical)
            ElseIf (_intErrMsgShow = 2) Then
                ' The writer is closed before this point, so the log file is complete on disk when
                ' its associated program opens it.
                ShellExecute(_strLogFile)
            End If
        Catch ex As Exception
            Dim objType As Type = MethodInfo.GetCurrentMethod().DeclaringType
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, objType.FullName & " / " & MethodInfo.GetCurrentMethod().Name & " / " & objType.Assembly.Location)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' Stopping the timer first makes the handler run only once. The Finally block then
            ' closes the form, so one tick is one complete run of the program.
            Me.Timer1.Stop()
            'ProgressBar 1
            With Me.ProgressBar1
                ' ProgressBar1 counts the phases. It advances once after SapUpdateStart succeeds,
                ' once before each of ShtUpdate, MachineUpdate and OrdUpdate, and once after
                ' SapUpdateEnd, so it ends exactly at its Maximum of 5. ProgressBar2 shows
                ' progress within a phase and wraps at 100.
                .Minimum = 0
                .Maximum = 5
                .Value = 0
            End With
            'ProgressBar 2
            With Me.ProgressBar2
                .Minimum = 0
                .Maximum = 100
                .Value = 0
            End With
            '------------------------------------------------------------------------------------------------------------------------------------------------------
            'Bei CAM anmelden
            _objCamConnection = New OracleConnection
            ' Both connections are opened before any data is read. If either Open throws, the
            ' catch logs the error and Finally closes the form without any table having been
            ' touched.
            _objCamConnection.ConnectionString = _strCamCnnStr
            _objCamConnection.Open()
            'Bei SAP anmelden
            _objSapConnection = New OracleConnection
            _objSapConnection.ConnectionString = _strSapCnnStr
            _objSapConnection.Open()
            'Tafelbestand cam-seitig aktualisieren
            If SapUpdateStart() Then
                ProgressBar1NextValue()
                '------------------------------------------------------------------------------------------------------------------------------------------------------
                Me.ToolStripStatusLabel1.Text = My.Resources.Msg_Sht_Update
                ProgressBar1NextValue()
                ShtUpdate()
                '------------------------------------------------------------------------------------------------------------------------------------------------------
                Me.ToolStripStatusLabel1.Text = My.Resources.Msg_Machine_Update
                ProgressBar1NextValue()
                MachineUpdate()
                '------------------------------------------------------------------------------------------------------------------------------------------------------
                Me.ToolStripStatusLabel1.Text = My.Resources.Msg_Ord_Update
                ProgressBar1NextValue()
                OrdUpdate()
                '------------------------------------------------------------------------------------------------------------------------------------------------------
                SapUpdateEnd()
                ProgressBar1NextValue()
                '------------------------------------------------------------------------------------------------------------------------------------------------------
            End If
            'Abmelden bei CAM
            _objCamConnection.Close()
            _objCamConnection = Nothing
            'Abmelden bei SAP
            _objSapConnection.Close()
            _objSapConnection = Nothing

            ' Both bars are set to full at the end. This also happens when SapUpdateStart returns
            ' False and no phase has run.
            Me.ProgressBar2.Value = Me.ProgressBar2.Maximum
            Me.ProgressBar1.Value = Me.ProgressBar1.Maximum
        Catch ex As Exception
            Dim objType As Type = MethodInfo.GetCurrentMethod().DeclaringType
            ' The message joins the declaring type, method name, assembly location, exception
            ' message and stack trace. Whichever update step threw, the steps after it and
            ' SapUpdateEnd are skipped.
            Dim strMsg As String = objType.FullName & " / " & MethodInfo.GetCurrentMethod().Name & " / " & objType.Assembly.Location & vbNewLine & ex.Message & vbNewLine & ex.StackTrace
            LogWrite(strMsg)
        Finally
            Close()
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub ProgressBar1NextValue()
        With Me.ProgressBar1
            ' The bar advances by one and wraps to Minimum once it has reached Maximum, because
            ' setting a Value above Maximum would throw. With Maximum 5, the sixth call after a
            ' reset to 0 shows 0 again.
            If (.Value < .Maximum) Then
                .Value += 1
            Else
                .Value = .Minimum
            End If
        End With
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub ProgressBar2NextValue()
        With Me.ProgressBar2
            ' ProgressBar2 uses the same wrapping step. ShtUpdate and OrdUpdate call it once per
            ' record, so with more than 100 records the bar cycles through 0 again instead of
            ' stopping.
            If (.Value < .Maximum) Then
                .Value += 1
            Else
                .Value = .Minimum
            End If
        End With
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function SapUpdateStart() As Boolean
        SapUpdateStart = False
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        Dim strDatumSoll As String
        Dim strDatumIst As String
        'SAP-UPDATE-Tabelle auslesen
        strCmd = "Select * From NC_UPDATE"
        objOracleCommand = New OracleCommand(strCmd, _objSapConnection)
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            strDatumSoll = objOracleDataReader.Item(0).ToString
            strDatumIst = objOracleDataReader.Item(1).ToString
            'Vorgang wurde bereits ausgeführt
            If (strDatumSoll = strDatumIst) Then
                Exit Do
            End If
            'Vorgang durchführen
            SapUpdateStart = True
            Exit Do
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()
        Return SapUpdateStart
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function SapUpdateEnd() As Boolean
        ' SapUpdateEnd copies Datum into Update_Datum on every NC_UPDATE row in one committed
        ' transaction. If that fails, a rollback is attempted, any error from the rollback is
        ' ignored, and the original exception is rethrown to Timer1_Tick.
        Dim objOracleTransaction As OracleTransaction = _objSapConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            Dim strCmd As String
            Dim objOracleCommand As OracleCommand
            'Vorgang wurde erfolgreich durchgeführt
            '"Datum" dient auch als Protokoll
            strCmd = "Update NC_UPDATE Set Update_Datum = Datum"
            objOracleCommand = New OracleCommand(strCmd, _objSapConnection)
            objOracleCommand.Transaction = objOracleTransaction
            iRowsAffected = objOracleCommand.ExecuteNonQuery()
            objOracleCommand.Dispose()
            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub ShtUpdate()
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        Dim hstCamSht As Hashtable
        Dim strMaterial As String
        Dim strMaterialFormat As String
        Dim strDimension As String
        Dim strSplit() As String
        Dim dblStaerke As Double
        ' This takes the character after the leading 0 of CStr(0.1), which is the current
        ' culture's decimal separator: "," under a German culture and "." under an English one.
        ' The thickness text is rewritten to use this separator so that the implicit conversion to
        ' Double below can parse it.
        Dim strDezZeichen As String = CStr(0.1).Substring(1, 1)
        ' Each phase resets ProgressBar2 to its Minimum before stepping it.
        Me.ProgressBar2.Value = Me.ProgressBar2.Minimum
        ProgressBar2NextValue()
        'CAM - Name der Schnittmaschine gegen DB prüfen.
        If Not CamMachineExists(_strCamShtMachine) Then
            'CAM - Zugriff auf Oracle-DB durchführen.
            CamMachineAdd(_strCamShtMachine)
        End If
        ProgressBar2NextValue()

        'CAM - Bestand an Blechtafeln auslesen.
        hstCamSht = CamShtGet()
        ProgressBar2NextValue()
        'SAP-Datenbankabfrage: Bestand an Blechtafeln
        strCmd = "Select * From NC_HLB"
        objOracleCommand = New OracleCommand(strCmd, _objSapConnection)
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            ProgressBar2NextValue()

            ' NC_HLB is read by position. Column 0 (MATNR) becomes the sheet's Filename and
            ' ProgramNumber, column 1 becomes Material, and column 2 is the dimension text parsed
            ' below.
            Dim strSap_MATNR As String = objOracleDataReader.Item(0).ToString
            Dim strSap_MATKL As String = objOracleDataReader.Item(1).ToString
            Dim strSap_Datasheet As String = objOracleDataReader.Item(2).ToString

            ' The lookup ignores case because CamShtGet builds the table with OrdinalIgnoreCase,
            ' so "abc" in NC_HLB matches "ABC" in Cam. Existing sheets are unlocked on every run.
            ' CamShtLocked only updates rows that are currently locked, so for an active sheet the
            ' unlock changes nothing.
            If hstCamSht.ContainsKey(strSap_MATNR) Then
                'Material gefunden
                'Aktives Material aus der CamSht-Liste entfernen
                hstCamSht.Remove(strSap_MATNR)
                'Material ist nicht gesperrt
                CamShtLocked(strSap_MATNR, False)
            Else
                'Material nicht gefunden
                '"Dimension": Ausgewertet wird die Zeichenkette xxx,ddxyyy,ddxzzz,dd
                '"MaterialFormat": Ausgewertet wird die Zeichenkette "xxx,ddxyyy,dd"
                '"Stärke": Ausgewertet wird die Zeichenkette "zzz,dd"
                strDimension = strSap_Datasheet.ToLower
                ' The text "1500,00X3000,00X2,50" is lower-cased and split on "x" into 1500,00,
                ' 3000,00 and 2,50. That gives the MaterialFormat "1500,00x3000,00" and a
                ' thickness of 2.5. Text with fewer than three parts throws
                ' IndexOutOfRangeException, which ends the whole run through Timer1_Tick's
                ' handler. Parts after the third are ignored.
                strSplit = strDimension.Split(CChar("x"))
                strMaterialFormat = strSplit(0) & "x" & strSplit(1)
                ' Both comma and point are replaced by the culture's separator, so "2.50" and
                ' "2,50" both become 2.5. The conversion to Double is implicit and throws on any
                ' text that is not a number.
                dblStaerke = (strSplit(2).Replace(",", strDezZeichen)).Replace(".", strDezZeichen)
                'Tafel anlegen
                CamShtAdd(strSap_MATNR, _strCamShtMachine, strSap_MATKL, strMaterialFormat, dblStaerke)
            End If
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()

        'Material ist inaktiv
        For Each strMaterial In hstCamSht.Keys
            ' Every sheet still in hstCamSht has no NC_HLB row and is locked. The lock only
            ' changes rows that are still unlocked, so later runs leave an already locked sheet as
            ' it is.
            ProgressBar2NextValue()
            'Material sperren
            CamShtLocked(strMaterial, True)
        Next
        Me.ProgressBar2.Value = Me.ProgressBar2.Maximum
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamMachineExists(ByVal strMachine As String) As Boolean
        'CAM - Maschine in DB prüfen.
        CamMachineExists = False
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        ' Count(*) returns a number, and Convert.ToBoolean turns any nonzero count into True. The
        ' name is compared by Oracle, whereas MachineUpdate checks names in a case-insensitive
        ' hashtable.
        strCmd = "Select Count(*) From Machine Where Machine = :pMachine"
        objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
        objOracleCommand.Parameters.Add(":pMachine", OracleType.VarChar, 50).Value = strMachine
        CamMachineExists = System.Convert.ToBoolean(objOracleCommand.ExecuteScalar)
        objOracleCommand.Dispose()
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamMachineAdd(ByVal strMachine As String) As Boolean
        'CAM - Maschine in DB anlegen.
        Dim objOracleTransaction As OracleTransaction = _objCamConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            Dim strCmd As String
            Dim objOracleCommand As OracleCommand
            strCmd = "Insert Into Machine (" & _
                     "Machine, " & _
                     "DirectoryType, " & _
                     "PepsCall, " & _
                     "PepsDirectory, " & _
                     "PepsFileExtension, " & _
                     "PepsBakFileExtension, " & _
                     "PepsRefFileExtension, " & _
                     "PepsRefBakFileExtension, " & _
                     "NcDirectory, " & _
                     "NcFileExtension, " & _
                     "SetFileExtension, " & _
                     "DatFileExtension, " & _
                     "NestFileExtension, " & _
                     "OptNcDirectory, " & _
                     "OptNcFileExtension, " & _
                     "DncCall, " & _
                     "TemplateFile, " & _
                     "NcExportDirectory, " & _
                     "NcExportFileExtensions, " & _
                     "ExportDirectory, " & _
                     "Machineextra01, " & _
                     "Machineextra02, " & _
                     "Machineextra03, " & _
                     "Machineextra04" & _
                     ") Values(" & _
                     ":pMachine, " & _
                     ":pDirectoryType, " & _
                     ":pPepsCall, " & _
                     ":pPepsDirectory, " & _
                     ":pPepsFileExtension, " & _
                     ":pPepsBakFileExtension, " & _
                     ":pPepsRefFileExtension, " & _
                     ":pPepsRefBakFileExtension, " & _
                     ":pNcDirectory, " & _
                     ":pNcFileExtension, " & _
                     ":pSetFileExtension, " & _
                     ":pDatFileExtension, " & _
                     ":pNestFileExtension, " & _
                     ":pOptNcDirectory, " & _
                     ":pOptNcFileExtension, " & _
                     ":pDncCall, " & _
                     ":pTemplateFile, " & _
                     ":pNcExportDirectory, " & _
                     ":pNcExportFileExtensions, " & _
                     ":pExportDirectory, " & _
                     ":pMachineextra01, " & _
                     ":pMachineextra02, " & _
                     ":pMachineextra03, " & _
                     ":pMachineextra04" & _
                     ")"
            objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
            objOracleCommand.Transaction = objOracleTransaction
            With objOracleCommand.Parameters
                .Add(":pMachine", OracleType.VarChar, 50).Value = strMachine
                .Add(":pDirectoryType", OracleType.Byte).Value = 0
                .Add(":pPepsCall", OracleType.VarChar, 250).Value = DBNull.Value
                ' Path.GetTempPath ends with a separator, so this gives <temp>\<assembly
                ' name>\Job. CamMachineGet returns this text as DirJob, and CamOrdPrtAdd creates
                ' the folder when it moves the first DXF into it.
                .Add(":pPepsDirectory", OracleType.VarChar, 150).Value = Path.GetTempPath() & My.Application.Info.AssemblyName & "\Job"
                .Add(":pPepsFileExtension", OracleType.VarChar, 10).Value = "vdm"
                .Add(":pPepsBakFileExtension", OracleType.VarChar, 10).Value = "vds"
                .Add(":pPepsRefFileExtension", OracleType.VarChar, 10).Value = "vdm"
                .Add(":pPepsRefBakFileExtension", OracleType.VarChar, 10).Value = "vds"
                .Add(":pNcDirectory", OracleType.VarChar, 150).Value = Path.GetTempPath() & My.Application.Info.AssemblyName & "\Nc"
                .Add(":pNcFileExtension", OracleType.VarChar, 10).Value = "txt"
                .Add(":pSetFileExtension", OracleType.VarChar, 10).Value = "set"
                .Add(":pDatFileExtension", OracleType.VarChar, 10).Value = "dat"
                .Add(":pNestFileExtension", OracleType.VarChar, 10).Value = "cfg"
                .Add(":pOptNcDirectory", OracleType.VarChar, 150).Value = DBNull.Value
                .Add(":pOptNcFileExtension", OracleType.VarChar, 10).Value = "dev"
                .Add(":pDncCall", OracleType.VarChar, 250).Value = DBNull.Value
                .Add(":pTemplateFile", OracleType.VarChar, 150).Value = DBNull.Value
                .Add(":pNcExportDirectory", OracleType.VarChar, 150).Value = DBNull.Value
                .Add(":pNcExportFileExtensions", OracleType.VarChar, 100).Value = "txt;set;dat"
                .Add(":pExportDirectory", OracleType.VarChar, 150).Value = DBNull.Value
                .Add(":pMachineextra01", OracleType.Int32).Value = 0
                .Add(":pMachineextra02", OracleType.Int32).Value = 0
                .Add(":pMachineextra03", OracleType.VarChar, 50).Value = DBNull.Value
                .Add(":pMachineextra04", OracleType.VarChar, 50).Value = DBNull.Value
            End With
            iRowsAffected = objOracleCommand.ExecuteNonQuery()
            objOracleCommand.Dispose()
            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamShtGet() As Hashtable
        'CAM - Alle Blechtafeln in DB auslesen.
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        ' CamShtGet reads every Data row whose Datatype is Sht into a case-insensitive table keyed
        ' by Filename. Each value is a nested table holding Filename, Material, MaterialFormat and
        ' MaterialThickness as strings. Two Filenames that differ only in case make Add throw an
        ' ArgumentException.
        Dim hstCamSht As New Hashtable(StringComparer.OrdinalIgnoreCase)
        strCmd = "Select Filename, Material, MaterialFormat, MaterialThickness From Data Where Datatype = :pDatatype"
        objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
        objOracleCommand.Parameters.Add(":pDatatype", OracleType.Int32).Value = _enumDatatype.Sht
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            Dim hstSht As New Hashtable(StringComparer.OrdinalIgnoreCase)
            hstSht.Add("Filename", objOracleDataReader.Item(0).ToString)
            hstSht.Add("Material", objOracleDataReader.Item(1).ToString)
            hstSht.Add("MaterialFormat", objOracleDataReader.Item(2).ToString)
            hstSht.Add("MaterialThickness", objOracleDataReader.Item(3).ToString)
            ' The key is the sheet's Filename. For sheets created by ShtUpdate this equals MATNR,
            ' which is how CamPrtAdd and CamOrdAdd find a part's sheet from the part's own MATNR.
            hstCamSht.Add(objOracleDataReader.Item(0).ToString, hstSht)
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()
        Return hstCamSht
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamShtAdd(ByVal strFilename As String, _
                               ByVal strMachine As String, _
                               ByVal strMaterial As String, _
                               ByVal strMaterialFormat As String, _
                               ByVal dblMaterialThickness As Double) As Boolean
        'CAM - Tafel in DB anlegen.
        Dim objOracleTransaction As OracleTransaction = _objCamConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            '---------------------------Data - Insert
            Dim strCmd1 As String
            Dim objOracleCommand1 As OracleCommand
            strCmd1 = "Insert Into Data (" & _
                      "Filename, " & _
                      "DataArchive, " & _
                      "Author, " & _
                      "CreateDate, " & _
                      "Machine, " & _
                      "Material, " & _
                      "MaterialFormat, " & _
                      "MaterialThickness, " & _
                      "Name, " & _
                      "ProgramNumber, " & _
                      "Released, " & _
                      "Version, " & _
                      "DataType" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pDataArchive, " & _
                      ":pAuthor, " & _
                      ":pCreateDate, " & _
                      ":pMachine, " & _
                      ":pMaterial, " & _
                      ":pMaterialFormat, " & _
                      ":pMaterialThickness, " & _
                      ":pName, " & _
                      ":pProgramNumber, " & _
                      ":pReleased, " & _
                      ":pVersion, " & _
                      ":pDataType" & _
                      ")"
            objOracleCommand1 = New OracleCommand(strCmd1, _objCamConnection)
            objOracleCommand1.Transaction = objOracleTransaction
            With objOracleCommand1.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
                .Add(":pDataArchive", OracleType.Int16).Value = _intCamShtDataArchive
                .Add(":pAuthor", OracleType.VarChar, 50).Value = "SAP"
                ' CreateDate is the local time of the client machine, not of the database server.
                .Add(":pCreateDate", OracleType.DateTime).Value = Now()
                .Add(":pMachine", OracleType.VarChar, 50).Value = strMachine
                .Add(":pMaterial", OracleType.VarChar, 50).Value = strMaterial
                .Add(":pMaterialFormat", OracleType.VarChar, 50).Value = strMaterialFormat
                .Add(":pMaterialThickness", OracleType.Double).Value = dblMaterialThickness
                ' Name joins Filename, Material and format with the thickness, for example "M1
                ' ST37 1500,00x3000,00x2.5". Double.ToString follows the current culture, so under
                ' a comma culture the thickness prints as 2,5.
                .Add(":pName", OracleType.VarChar, 100).Value = strFilename & " " & strMaterial & " " & strMaterialFormat & "x" & dblMaterialThickness.ToString
                .Add(":pProgramNumber", OracleType.VarChar, 255).Value = strFilename
                .Add(":pReleased", OracleType.Int16).Value = 0
                .Add(":pVersion", OracleType.Int16).Value = 0
                .Add(":pDataType", OracleType.Int16).Value = _enumDatatype.Sht
            End With
            iRowsAffected = objOracleCommand1.ExecuteNonQuery()
            objOracleCommand1.Dispose()
            '---------------------------Electrode - Insert
            Dim strCmd2 As String
            Dim objOracleCommand2 As OracleCommand
            strCmd2 = "Insert Into Electrode (" & _
                      "Filename" & _
                      ") Values(" & _
                      ":pFilename" & _
                      ")"
            objOracleCommand2 = New OracleCommand(strCmd2, _objCamConnection)
            objOracleCommand2.Transaction = objOracleTransaction
            With objOracleCommand2.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
            End With
            iRowsAffected = objOracleCommand2.ExecuteNonQuery()
            objOracleCommand2.Dispose()
            '---------------------------Extra - Insert
            Dim strCmd3 As String
            Dim objOracleCommand3 As OracleCommand
            strCmd3 = "Insert Into Extra (" & _
                      "Filename" & _
                      ") Values(" & _
                      ":pFilename" & _
                      ")"
            objOracleCommand3 = New OracleCommand(strCmd3, _objCamConnection)
            objOracleCommand3.Transaction = objOracleTransaction
            With objOracleCommand3.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
            End With
            iRowsAffected = objOracleCommand3.ExecuteNonQuery()
            objOracleCommand3.Dispose()
            '---------------------------Nest - Insert
            Dim strCmd4 As String
            Dim objOracleCommand4 As OracleCommand
            strCmd4 = "Insert Into Nest (" & _
                      "Filename, " & _
                      "NestStatus, " & _
                      "NestShtType, " & _
                      "NestShtCount" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pNestStatus, " & _
                      ":pNestShtType, " & _
                      ":pNestShtCount" & _
                      ")"
            objOracleCommand4 = New OracleCommand(strCmd4, _objCamConnection)
            objOracleCommand4.Transaction = objOracleTransaction
            With objOracleCommand4.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
                .Add(":pNestStatus", OracleType.Int16).Value = 0
                .Add(":pNestShtType", OracleType.Int16).Value = 0
                .Add(":pNestShtCount", OracleType.Int16).Value = 0
            End With
            iRowsAffected = objOracleCommand4.ExecuteNonQuery()
            objOracleCommand4.Dispose()

            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamShtLocked(ByVal strFilename As String, ByVal bolLocked As Boolean) As Boolean
        'Tafel in DB sperren/entsperren.
        Dim objOracleTransaction As OracleTransaction = _objCamConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            '------------------Data - Update
            Dim strCmd1 As String
            Dim objOracleCommand1 As OracleCommand
            strCmd1 = "Update Data Set DataArchive = :pDataArchiveNew Where Filename = :pFilename And DataArchive = :pDataArchive"
            objOracleCommand1 = New OracleCommand(strCmd1, _objCamConnection)
            objOracleCommand1.Transaction = objOracleTransaction
            With objOracleCommand1.Parameters
                ' With _intCamShtDataArchive = 1, an active sheet with DataArchive 1 and
                ' NestStatus 0 locks to 0 and 2, and unlocks back to 1 and 0.
                If (bolLocked) Then
                    .Add(":pDataArchiveNew", OracleType.Int16).Value = 0
                    .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
                    .Add(":pDataArchive", OracleType.Int16).Value = 1
                Else
                    .Add(":pDataArchiveNew", OracleType.Int16).Value = _intCamShtDataArchive
                    .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
                    .Add(":pDataArchive", OracleType.Int16).Value = 0
                End If
            End With
            iRowsAffected = objOracleCommand1.ExecuteNonQuery()
            objOracleCommand1.Dispose()
            '------------------Nest - Update
            Dim strCmd2 As String
            Dim objOracleCommand2 As OracleCommand
            strCmd2 = "Update Nest Set NestStatus = :pNestStatusNew Where Filename = :pFilename And NestStatus = :pNestStatus"
            objOracleCommand2 = New OracleCommand(strCmd2, _objCamConnection)
            objOracleCommand2.Transaction = objOracleTransaction
            With objOracleCommand2.Parameters
                If (bolLocked) Then
                    .Add(":pNestStatusNew", OracleType.Int16).Value = 2
                    .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
                    .Add(":pNestStatus", OracleType.Int16).Value = 0
                Else
                    .Add(":pNestStatusNew", OracleType.Int16).Value = 0
                    .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
                    .Add(":pNestStatus", OracleType.Int16).Value = 2
                End If
            End With
            iRowsAffected = objOracleCommand2.ExecuteNonQuery()
            objOracleCommand2.Dispose()

            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamMachineGet() As Hashtable
        'CAM - Alle Schnittmaschinen in DB auslesen.
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        ' CamMachineGet builds a case-insensitive table keyed by machine name. Each value holds
        ' Machine, DirJob (from PepsDirectory) and DirNc (from NcDirectory), with both folder
        ' texts passed through clsCom.PathReplacePlaceholder. CamOrdPrtAdd uses DirJob as the DXF
        ' target, and CamNcDataDelete searches both folders for files to delete.
        Dim hstCam As New Hashtable(StringComparer.OrdinalIgnoreCase)
        strCmd = "Select Machine, PepsDirectory, NcDirectory From Machine"
        objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            Dim hstMachine As New Hashtable(StringComparer.OrdinalIgnoreCase)
            hstMachine.Add("Machine", objOracleDataReader.Item(0).ToString)
            hstMachine.Add("DirJob", clsCom.PathReplacePlaceholder(objOracleDataReader.Item(1).ToString))
            hstMachine.Add("DirNc", clsCom.PathReplacePlaceholder(objOracleDataReader.Item(2).ToString))
            hstCam.Add(objOracleDataReader.Item(0).ToString, hstMachine)
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()
        Return hstCam
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub MachineUpdate()
        Me.ProgressBar2.Value = Me.ProgressBar2.Minimum
        ProgressBar2NextValue()
        'CAM-seitig vorhandene Maschinen auslesen.
        Dim hstCam As Hashtable = CamMachineGet()
        ProgressBar2NextValue()
        'CAM - Name der Schnittmaschine gegen DB prüfen.
        Dim strMachine As String = _strCamPrtMachine
        ' Unlike ShtUpdate and OrdUpdate, this check uses the hashtable from CamMachineGet, so a
        ' name that differs from an existing machine only in case counts as present and is not
        ' inserted again.
        If Not hstCam.ContainsKey(strMachine) Then
            CamMachineAdd(strMachine)
        End If
        Me.ProgressBar2.Value = Me.ProgressBar2.Maximum
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub OrdUpdate()
        Me.ProgressBar2.Value = Me.ProgressBar2.Minimum
        ProgressBar2NextValue()
        'CAM - Name der Schnittmaschine gegen DB prüfen.
        If Not CamMachineExists(_strCamOrdMachine) Then
            'CAM - Zugriff auf Oracle-DB durchführen.
            CamMachineAdd(_strCamOrdMachine)
        End If

        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        'CAM - Schnittmaschinen und Blechtafeln auslesen.
        Dim hstCamMachine As Hashtable = CamMachineGet()
        ProgressBar2NextValue()
        Dim hstCamSht As Hashtable = CamShtGet()
        ProgressBar2NextValue()
        'SAP - Zu bearbeitende Aufträge auslesen.
        strCmd = "Select * From NC_KO" & _
                 " Where Not((ISTAT = :pISTAT_RUECK) or (ISTAT = :pISTAT_TABG) or (ISTAT=:pISTAT_FREI AND NCSTAT=:pNCSTAT_RUECK) or (ISTAT=:pISTAT_SPER AND NCSTAT=:pNCSTAT_SPER) or (ISTAT=:pISTAT_LOESC AND NCSTAT=:pNCSTAT_LOESC))" & _
                 " and MANDT = :pMANDT"
        objOracleCommand = New OracleCommand(strCmd, _objSapConnection)
        With objOracleCommand.Parameters
            .Add(":pISTAT_RUECK", OracleType.VarChar, 4).Value = _enumKoISTAT.RUECK 'RÜCK
            .Add(":pISTAT_TABG", OracleType.VarChar, 4).Value = _enumKoISTAT.TAGB
            .Add(":pISTAT_FREI", OracleType.VarChar, 4).Value = _enumKoISTAT.FREI
            .Add(":pNCSTAT_RUECK", OracleType.VarChar, 4).Value = _enumKoNCSTAT.RUECK 'RÜCK
            .Add(":pISTAT_SPER", OracleType.VarChar, 4).Value = _enumKoISTAT.SPER
            .Add(":pNCSTAT_SPER", OracleType.VarChar, 4).Value = _enumKoNCSTAT.SPER
            .Add(":pISTAT_LOESC", OracleType.VarChar, 4).Value = _enumKoISTAT.LOESC 'LÖKZ
            .Add(":pNCSTAT_LOESC", OracleType.VarChar, 4).Value = _enumKoNCSTAT.LOESC 'LÖKZ
            .Add(":pMANDT", OracleType.VarChar, 3).Value = _strSapMandt
        End With
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            ProgressBar2NextValue()
            ' Columns are read by name here, so NC_KO's column order does not matter, unlike the
            ' reads by position in SapUpdateStart and ShtUpdate.
            Dim strAUFNR As String = objOracleDataReader.Item("AUFNR").ToString
            Dim strISTAT As String = objOracleDataReader.Item("ISTAT").ToString
            Dim strNCSTAT As String = objOracleDataReader.Item("NCSTAT").ToString
            ' An order's AUFNR is its Filename in Cam. An empty result from CamNcDataGet means no
            ' order record exists there yet, and each branch below depends on that.
            Dim hstCamNcData As Hashtable = CamNcDataGet(strAUFNR)
            'Datensätze durchlesen. Alle DOKNR ad-hoc bearbeiten.
            Select Case strISTAT
                Case _enumKoISTAT.FREI
                    'Cam neuen Auftrag anlegen
                    If (hstCamNcData.Count = 0) Then
                        ' The reader is passed while it sits on the current NC_KO row. The called
                        ' methods read its columns but do not call Read, which would make this
                        ' loop skip orders. The parts are created before the order so that
                        ' CamOrdAdd can link existing part records in NestOrd.
                        CamOrdPrtAdd(objOracleDataReader, hstCamMachine, hstCamSht)
                        CamOrdAdd(objOracleDataReader, hstCamMachine, hstCamSht)
                    Else
                        'Auftrag bereits vorhanden. Dem aktuellen Auftrag werden die neuen Eigenschaften zugewiesen.
                        CamOrdUpdate(objOracleDataReader, hstCamNcData)
                    End If
                ' A locked order with no Cam data gets LÖKZ directly. With Cam data, CamOrdUpdate
                ' first reports the progress, and then CamOrdLocked writes SPER, which replaces
                ' whatever status CamOrdUpdate has just set.
                Case _enumKoISTAT.SPER
                    'SAP-Anwender hat Auftrag gesperrt
                    If (hstCamNcData.Count = 0) Then
                        'Noch kein altes Nc-Programm vorhanden. Auftragsstatus in SAP auf LÖKZ setzen
                        SapKoNcstatSet(strAUFNR, _enumKoNCSTAT.LOESC)
                    Else
                        'Satz ist bereits in Cam vorhanden. Auftrag sperren.
                        CamOrdUpdate(objOracleDataReader, hstCamNcData)
                        CamOrdLocked(strAUFNR)
                    End If

                ' With Cam data, CamOrdDelete removes the files and records and then writes LÖKZ.
                ' Either way NCSTAT ends as LÖKZ, and the query leaves the order out from the next
                ' run on. ISTAT values other than these three are read but change nothing.
                Case _enumKoISTAT.LOESC
                    'SAP-Anwender hat Löschkennzeichen gesetzt
                    If (hstCamNcData.Count = 0) Then
                        'Noch kein altes Nc-Programm vorhanden. Auftragsstatus in SAP auf LÖKZ setzen
                        SapKoNcstatSet(strAUFNR, _enumKoNCSTAT.LOESC)
                    Else
                        'Satz ist bereits in Cam vorhanden.
                        CamOrdDelete(strAUFNR, hstCamMachine)
                    End If
            End Select
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()

        Me.ProgressBar2.Value = Me.ProgressBar2.Maximum
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamNcDataGet(ByVal strFilename As String) As Hashtable
        'DB: NC-TABELLEN DATEN ARCHIV, DIE ARCHIVE, ARCHIVE_NESTED, ARCHIVE_BACK, ARCHIVE_NESTED_BACK
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        ' CamNcDataGet flattens the matching NcData row into one case-insensitive table from
        ' column name to value, with DBNull values included. An empty table means there is no row,
        ' and callers use Count = 0 as the existence test. A second row for the same Filename
        ' makes Add throw on the repeated column name.
        Dim hstNcData As New Hashtable(StringComparer.OrdinalIgnoreCase)
        strCmd = "Select * From NcData Where Filename = :pFilename"
        objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
        objOracleCommand.Parameters.Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            For i As Integer = 0 To objOracleDataReader.FieldCount - 1
                hstNcData.Add(objOracleDataReader.GetName(i), objOracleDataReader.GetValue(i))
            Next
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()
        Return hstNcData
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamNstOrdGet(ByVal strOrdFilename As String, ByVal strOrdPrtFilename As String) As Hashtable
        'DB: NC-TABELLE BEARBEITUNGSREIHENFOLGE
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        ' CamNstOrdGet flattens the NestOrd row that links an order (OrdFilename = AUFNR) to one
        ' part (OrdPrtFilename = DOKNR), as written by CamOrdAdd. If there is no such row, the
        ' table is empty and every lookup CamOrdUpdate makes in it returns Nothing.
        Dim hstNcOrdData As New Hashtable(StringComparer.OrdinalIgnoreCase)
        strCmd = "Select * From NestOrd Where OrdFilename = :pOrdFilename And OrdPrtFilename = :pOrdPrtFilename"
        objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
        objOracleCommand.Parameters.Add(":pOrdFilename", OracleType.VarChar, 255).Value = strOrdFilename
        objOracleCommand.Parameters.Add(":pOrdPrtFilename", OracleType.VarChar, 255).Value = strOrdPrtFilename
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            For i As Integer = 0 To objOracleDataReader.FieldCount - 1
                hstNcOrdData.Add(objOracleDataReader.GetName(i), objOracleDataReader.GetValue(i))
            Next
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()
        Return hstNcOrdData
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamNstOrdShtGet(ByVal strOrdFilename As String, ByVal strOrdPrtFilename As String) As Hashtable
        'DB: NC-PROGRAMME ZU AUFTRAG UND TEIL
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        Dim hstNcOrdSht As New Hashtable(StringComparer.OrdinalIgnoreCase)
        ' The query collects the nesting programs that contain this part for this order, joined
        ' with Nest. It keeps only programs whose NestStatus is 1, 3, 5 or 7, meaning the lowest
        ' bit is set. The rows are then grouped by PrgFilename, and PrgPrtCount, PrgPrtSum and
        ' PrgPrtWaste are added up.
        strCmd = "SELECT p1.PRGFILENAME, p1.PRGSHTFILENAME, p1.PRGPRTCOUNT, p2.PRGPRTSUM, p2.PRGPRTWASTE FROM (NestPrg p1 INNER JOIN NestPrgPrt p2 ON (p1.PRGFILENAME = p2.PRGFILENAME) AND (p1.PRGPRTFILENAME = p2.PRGPRTFILENAME)) INNER JOIN NEST p3 ON p1.PRGFILENAME = p3.FILENAME WHERE p2.PRGORDFILENAME=:pOrdFilename AND p2.PRGPRTFILENAME=:pOrdPrtFilename AND p3.NESTSTATUS IN (1,3,5,7)"
        objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
        objOracleCommand.Parameters.Add(":pOrdFilename", OracleType.VarChar, 255).Value = strOrdFilename
        objOracleCommand.Parameters.Add(":pOrdPrtFilename", OracleType.VarChar, 255).Value = strOrdPrtFilename
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            Dim hstNcNstOrdSht As New Hashtable(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To objOracleDataReader.FieldCount - 1
                hstNcNstOrdSht.Add(objOracleDataReader.GetName(i), objOracleDataReader.GetValue(i))
            Next
            ' Two rows for program P1 with PrgPrtSum 3 and 2 end as one entry for P1 with
            ' PrgPrtSum 5, while PrgShtFilename is kept from the first row. The inner tables
            ' ignore case, so the mixed-case names here find Oracle's upper-case column names.
            If hstNcOrdSht.ContainsKey(hstNcNstOrdSht("PrgFilename")) Then
                With hstNcOrdSht(hstNcNstOrdSht("PrgFilename"))
                    .Item("PrgPrtCount") += hstNcNstOrdSht("PrgPrtCount")
                    .Item("PrgPrtSum") += hstNcNstOrdSht("PrgPrtSum")
                    .Item("PrgPrtWaste") += hstNcNstOrdSht("PrgPrtWaste")
                End With
            Else
                hstNcOrdSht.Add(hstNcNstOrdSht("PrgFilename"), hstNcNstOrdSht)
            End If
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()
        Return hstNcOrdSht
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub CamOrdPrtAdd(ByRef objDataReaderKo As OracleDataReader, ByRef objHtMachine As Hashtable, ByRef objHtSht As Hashtable)
        ' CamOrdPrtAdd walks the order's NC_PO rows. Parts not yet in Cam are created through
        ' CamPrtAdd and get their DXF moved. Existing parts whose NestStatus has bit 4 set get
        ' NC_PO.NCSTAT SPER. Parts are found by DOKNR alone, so a DOKNR already created for
        ' another order is reused, not created again.
        Dim strSap_AUFNR As String = objDataReaderKo.Item("AUFNR").ToString
        Dim strCmd As String
        Dim objOracleCommand As OracleCommand
        Dim objOracleDataReader As OracleDataReader
        'SAP - Teilereihenfolge des Auftrags auslesen.
        strCmd = "Select * From NC_PO Where AUFNR = :pAUFNR"
        objOracleCommand = New OracleCommand(strCmd, _objSapConnection)
        With objOracleCommand.Parameters
            .Add(":pAUFNR", OracleType.VarChar, 12).Value = strSap_AUFNR
        End With
        objOracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            Dim strSap_DOKNR As String = objOracleDataReader.Item("DOKNR").ToString
            Dim hstCamNcData As Hashtable = CamNcDataGet(strSap_DOKNR)
            If (hstCamNcData.Count = 0) Then
                If (CamPrtAdd(objDataReaderKo, objOracleDataReader, objHtMachine, objHtSht)) Then
                    ' The DXF is copied to <DirJob>\<DOKNR>.dxf, overwriting any file already
                    ' there, and the source is deleted only after the copy has succeeded. If the
                    ' source file does not exist, nothing is copied and no error is raised. The
                    ' job folder is created the first time it is needed.
                    Dim strDxfFilename As String = _strSapDirDxf & "\" & strSap_DOKNR & ".dxf"
                    Dim strMachine As String = _strCamPrtMachine
                    ' DirJob comes from the machine table read in OrdUpdate. MachineUpdate has
                    ' already added _strCamPrtMachine, so the lookup finds it. Without that entry,
                    ' .Item on Nothing would throw after the part had already been committed.
                    Dim strDirJob As String = objHtMachine(strMachine).Item("DirJob")
                    Dim strJobFilename As String = strDirJob & "\" & strSap_DOKNR & ".dxf"

                    If File.Exists(strDxfFilename) Then
                        If Not Directory.Exists(strDirJob) Then
                            Directory.CreateDirectory(strDirJob)
                        End If
                        File.Copy(strDxfFilename, strJobFilename, True)
                        File.Delete(strDxfFilename)
                    End If
                End If
            Else
                ' NestStatus 5 (binary 101) and 6 have bit 4 set and give SPER; 2 and 3 do not.
                ' SapPoNcstatSet writes only when the row's status differs, so later runs make no
                ' further change.
                If (hstCamNcData("NestStatus") And 4) = 4 Then
                    'Teilereihenfolge ist bereits anderweitig verschachtelt worden. Drucklauf-Sperre setzen.
                    SapPoNcstatSet(strSap_AUFNR, strSap_DOKNR, _enumPoNCSTAT.SPER)
                End If
            End If
        Loop
        objOracleDataReader.Close()
        objOracleCommand.Dispose()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamPrtAdd(ByRef objDataReaderKo As OracleDataReader, ByRef objDataReaderPo As OracleDataReader, ByRef objHtMachine As Hashtable, ByRef objHtSht As Hashtable) As Boolean
        'CAM - Teil anlegen.
        Dim objOracleTransaction As OracleTransaction = _objCamConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            Dim strDOKNR As String
            Dim strMATNR As String
            '---------------------------Data - Insert
            Dim strCmd1 As String
            Dim objOracleCommand1 As OracleCommand
            strCmd1 = "Insert Into Data (" & _
                      "Filename, " & _
                      "DataArchive, " & _
                      "Author, " & _
                      "CreateDate, " & _
                      "Machine, " & _
                      "Material, " & _
                      "MaterialFormat, " & _
                      "MaterialThickness, " & _
                      "ProgramNumber, " & _
                      "Released, " & _
                      "Version, " & _
                      "DataType, " & _
                      "Adresstext, " & _
                      "Name, " & _
                      "PartNumber, " & _
                      "ProjectName, " & _
                      "ProjectNumber, " & _
                      "DrawingNumber" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pDataArchive, " & _
                      ":pAuthor, " & _
                      ":pCreateDate, " & _
                      ":pMachine, " & _
                      ":pMaterial, " & _
                      ":pMaterialFormat, " & _
                      ":pMaterialThickness, " & _
                      ":pProgramNumber, " & _
                      ":pReleased, " & _
                      ":pVersion, " & _
                      ":pDataType, " & _
                      ":pAdresstext, " & _
                      ":pName, " & _
                      ":pPartNumber, " & _
                      ":pProjectName, " & _
                      ":pProjectNumber, " & _
                      ":pDrawingNumber" & _
                      ")"
            objOracleCommand1 = New OracleCommand(strCmd1, _objCamConnection)
            objOracleCommand1.Transaction = objOracleTransaction
            ' The DOKNR becomes the part's Filename, ProgramNumber and PartNumber, which is the key
            ' CamNcDataGet and NestOrd use for the part.
            strDOKNR = objDataReaderPo.Item("DOKNR").ToString
            strMATNR = objDataReaderPo.Item("MATNR").ToString
            With objOracleCommand1.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strDOKNR
                .Add(":pDataArchive", OracleType.Int16).Value = _intCamPrtDataArchive
                .Add(":pAuthor", OracleType.VarChar, 50).Value = objDataReaderKo.Item("ERNAM").ToString
                .Add(":pCreateDate", OracleType.DateTime).Value = Now()
                .Add(":pMachine", OracleType.VarChar, 50).Value = _strCamPrtMachine
                .Add(":pMaterial", OracleType.VarChar, 50).Value = objHtSht(strMATNR).Item("Material")
                .Add(":pMaterialFormat", OracleType.VarChar, 50).Value = objHtSht(strMATNR).Item("MaterialFormat")
                .Add(":pMaterialThickness", OracleType.Double).Value = objHtSht(strMATNR).Item("MaterialThickness")
                .Add(":pProgramNumber", OracleType.VarChar, 255).Value = strDOKNR
                .Add(":pReleased", OracleType.Int16).Value = 0
                .Add(":pVersion", OracleType.Int16).Value = 0
                .Add(":pDataType", OracleType.Int16).Value = _enumDatatype.Prt
                .Add(":pAdresstext", OracleType.VarChar, 255).Value = objDataReaderPo.Item("MODELLART").ToString 'Text 1
                .Add(":pName", OracleType.VarChar, 100).Value = objDataReaderPo.Item("ZBEZ2").ToString 'Text 2
                .Add(":pPartNumber", OracleType.VarChar, 50).Value = strDOKNR 'DOKNR
                .Add(":pProjectName", OracleType.VarChar, 255).Value = objDataReaderPo.Item("MAKTX").ToString 'MAKTX
                .Add(":pProjectNumber", OracleType.VarChar, 255).Value = objDataReaderPo.Item("MATNR").ToString 'MATNR
                .Add(":pDrawingNumber", OracleType.VarChar, 50).Value = objDataReaderPo.Item("SLTKZ").ToString 'SLTKZ
            End With
            iRowsAffected = objOracleCommand1.ExecuteNonQuery()
            objOracleCommand1.Dispose()
            '---------------------------Electrode - Insert
            Dim strCmd2 As String
            Dim objOracleCommand2 As OracleCommand
            strCmd2 = "Insert Into Electrode (" & _
                      "Filename" & _
                      ") Values(" & _
                      ":pFilename" & _
                      ")"
            objOracleCommand2 = New OracleCommand(strCmd2, _objCamConnection)
            objOracleCommand2.Transaction = objOracleTransaction
            With objOracleCommand2.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strDOKNR
            End With
            iRowsAffected = objOracleCommand2.ExecuteNonQuery()
            objOracleCommand2.Dispose()
            '---------------------------Extra - Insert
            Dim strCmd3 As String
            Dim objOracleCommand3 As OracleCommand
            strCmd3 = "Insert Into Extra (" & _
                      "Filename, " & _
                      "Long01, " & _
                      "Text04" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pLong01, " & _
                      ":pText04" & _
                      ")"
            objOracleCommand3 = New OracleCommand(strCmd3, _objCamConnection)
            objOracleCommand3.Transaction = objOracleTransaction
            With objOracleCommand3.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strDOKNR
                ' RSNUM is passed as the raw reader value rather than as text, so a numeric value
                ' keeps its type and a null in NC_PO reaches Long01 as DBNull.
                .Add(":pLong01", OracleType.Int32).Value = objDataReaderPo.Item("RSNUM") 'Reservierungsnummer
                .Add(":pText04", OracleType.VarChar, 50).Value = objDataReaderKo.Item("FERTH").ToString
            End With
            iRowsAffected = objOracleCommand3.ExecuteNonQuery()
            objOracleCommand3.Dispose()
            '---------------------------Nest - Insert
            Dim strCmd4 As String
            Dim objOracleCommand4 As OracleCommand
            strCmd4 = "Insert Into Nest (" & _
                      "Filename, " & _
                      "NestStatus, " & _
                      "NestRotation" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pNestStatus, " & _
                      ":pNestRotation" & _
                      ")"
            objOracleCommand4 = New OracleCommand(strCmd4, _objCamConnection)
            objOracleCommand4.Transaction = objOracleTransaction
            With objOracleCommand4.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strDOKNR
                .Add(":pNestStatus", OracleType.Int16).Value = 0
                ' A new part starts with NestStatus 0 and the configured rotation. CamOrdPrtAdd
                ' and CamOrdUpdate later test bit 4 of this NestStatus to decide whether to set
                ' SPER.
                .Add(":pNestRotation", OracleType.Int16).Value = _intCamPrtNestRotation
            End With
            iRowsAffected = objOracleCommand4.ExecuteNonQuery()
            objOracleCommand4.Dispose()

            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function SapKoNcstatSet(ByVal strAUFNR As String, _
                                    ByVal strNCSTAT As String) As Boolean
        'SAP AuftragStatus setzen.
        Dim objOracleTransaction As OracleTransaction = _objSapConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            Dim strCmd As String
            Dim objOracleCommand As OracleCommand
            strCmd = "Update NC_KO SET NCSTAT = :pNCSTAT Where NCSTAT <> :pNCSTAT_1 And AUFNR = :pAUFNR"
            objOracleCommand = New OracleCommand(strCmd, _objSapConnection)
            objOracleCommand.Transaction = objOracleTransaction
            With objOracleCommand.Parameters
                .Add(":pNCSTAT", OracleType.VarChar, 4).Value = strNCSTAT
                .Add(":pNCSTAT_1", OracleType.VarChar, 4).Value = strNCSTAT
                .Add(":pAUFNR", OracleType.VarChar, 12).Value = strAUFNR
            End With
            iRowsAffected = objOracleCommand.ExecuteNonQuery()
            objOracleCommand.Dispose()
            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function SapPoNcstatSet(ByVal strAUFNR As String, _
                                    ByVal strDOKNR As String, _
                                    ByVal strNCSTAT As String) As Boolean
        'SAP Teilereihenfolge Drucklauf-Status setzen.
        Dim objOracleTransaction As OracleTransaction = _objSapConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            Dim strCmd As String
            Dim objOracleCommand As OracleCommand
            strCmd = "Update NC_PO SET NCSTAT = :pNCSTAT Where NCSTAT <> :pNCSTAT_1 And AUFNR = :pAUFNR And DOKNR = :pDOKNR"
            objOracleCommand = New OracleCommand(strCmd, _objSapConnection)
            objOracleCommand.Transaction = objOracleTransaction
            With objOracleCommand.Parameters
                .Add(":pNCSTAT", OracleType.VarChar, 4).Value = strNCSTAT
                .Add(":pNCSTAT_1", OracleType.VarChar, 4).Value = strNCSTAT
                .Add(":pAUFNR", OracleType.VarChar, 12).Value = strAUFNR
                .Add(":pDOKNR", OracleType.VarChar, 25).Value = strDOKNR
            End With
            iRowsAffected = objOracleCommand.ExecuteNonQuery()
            objOracleCommand.Dispose()
            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamOrdAdd(ByRef objDataReaderKo As OracleDataReader, ByRef objHtMachine As Hashtable, ByRef objHtSht As Hashtable) As Boolean
        'CAM - Auftrag anlegen.
        Dim objOracleTransaction As OracleTransaction = _objCamConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            Dim strAUFNR As String
            Dim strMATNR As String
            '---------------------------Data - Insert
            Dim strCmd1 As String
            Dim objOracleCommand1 As OracleCommand
            strCmd1 = "Insert Into Data (" & _
                      "Filename, " & _
                      "DataArchive, " & _
                      "Author, " & _
                      "CreateDate, " & _
                      "Machine, " & _
                      "Material, " & _
                      "MaterialFormat, " & _
                      "MaterialThickness, " & _
                      "ProgramNumber, " & _
                      "ProjectNumber, " & _
                      "Released, " & _
                      "Version, " & _
                      "DataType, " & _
                      "OrderNumber" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pDataArchive, " & _
                      ":pAuthor, " & _
                      ":pCreateDate, " & _
                      ":pMachine, " & _
                      ":pMaterial, " & _
                      ":pMaterialFormat, " & _
                      ":pMaterialThickness, " & _
                      ":pProgramNumber, " & _
                      ":pProjectNumber, " & _
                      ":pReleased, " & _
                      ":pVersion, " & _
                      ":pDataType, " & _
                      ":pOrderNumber" & _
                      ")"
            objOracleCommand1 = New OracleCommand(strCmd1, _objCamConnection)
            objOracleCommand1.Transaction = objOracleTransaction
            strAUFNR = objDataReaderKo.Item("AUFNR").ToString
            strMATNR = objDataReaderKo.Item("MATNR").ToString
            With objOracleCommand1.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strAUFNR
                .Add(":pDataArchive", OracleType.Int16).Value = _intCamOrdDataArchive
                .Add(":pAuthor", OracleType.VarChar, 50).Value = objDataReaderKo.Item("ERNAM").ToString
                .Add(":pCreateDate", OracleType.DateTime).Value = Now()
                .Add(":pMachine", OracleType.VarChar, 50).Value = _strCamOrdMachine
                ' Orders carry no material, so the three material columns are stored as null, and
                ' the order machine goes into Machine.
                .Add(":pMaterial", OracleType.VarChar, 50).Value = DBNull.Value
                .Add(":pMaterialFormat", OracleType.VarChar, 50).Value = DBNull.Value
                .Add(":pMaterialThickness", OracleType.Double).Value = DBNull.Value
                .Add(":pProgramNumber", OracleType.VarChar, 255).Value = strAUFNR
                .Add(":pProjectNumber", OracleType.VarChar, 255).Value = strMATNR
                .Add(":pReleased", OracleType.Int16).Value = 0
                .Add(":pVersion", OracleType.Int16).Value = 0
                .Add(":pDataType", OracleType.Int16).Value = _enumDatatype.Ord
                .Add(":pOrderNumber", OracleType.VarChar, 255).Value = strAUFNR
            End With
            iRowsAffected = objOracleCommand1.ExecuteNonQuery()
            objOracleCommand1.Dispose()
            '---------------------------Electrode - Insert
            Dim strCmd2 As String
            Dim objOracleCommand2 As OracleCommand
            strCmd2 = "Insert Into Electrode (" & _
                      "Filename" & _
                      ") Values(" & _
                      ":pFilename" & _
                      ")"
            objOracleCommand2 = New OracleCommand(strCmd2, _objCamConnection)
            objOracleCommand2.Transaction = objOracleTransaction
            With objOracleCommand2.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strAUFNR
            End With
            iRowsAffected = objOracleCommand2.ExecuteNonQuery()
            objOracleCommand2.Dispose()
            '---------------------------Extra - Insert
            Dim strCmd3 As String
            Dim objOracleCommand3 As OracleCommand
            strCmd3 = "Insert Into Extra (" & _
                      "Filename, " & _
                      "Date01, " & _
                      "Date02, " & _
                      "Date03, " & _
                      "Text01, " & _
                      "Text02, " & _
                      "Text03, " & _
                      "Text04" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pDate01, " & _
                      ":pDate02, " & _
                      ":pDate03, " & _
                      ":pText01, " & _
                      ":pText02, " & _
                      ":pText03, " & _
                      ":pText04" & _
                      ")"
            objOracleCommand3 = New OracleCommand(strCmd3, _objCamConnection)
            objOracleCommand3.Transaction = objOracleTransaction
            With objOracleCommand3.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strAUFNR
                ' An empty date text becomes DBNull. A non-empty one is passed as the reader
                ' value's ToString text to the DateTime parameter. IIf evaluates both
                ' alternatives, so the column is read twice.
                .Add(":pDate01", OracleType.DateTime).Value = IIf(objDataReaderKo.Item("GLTRS").ToString.Length = 0, DBNull.Value, objDataReaderKo.Item("GLTRS").ToString) 'Endtermin
                .Add(":pDate02", OracleType.DateTime).Value = IIf(objDataReaderKo.Item("ERSDA").ToString.Length = 0, DBNull.Value, objDataReaderKo.Item("ERSDA").ToString) 'Anlagedatum
                .Add(":pDate03", OracleType.DateTime).Value = IIf(objDataReaderKo.Item("LAEDA").ToString.Length = 0, DBNull.Value, objDataReaderKo.Item("LAEDA").ToString) 'Änderungsdatum
                .Add(":pText01", OracleType.VarChar, 50).Value = objDataReaderKo.Item("KDAUF").ToString
                .Add(":pText02", OracleType.VarChar, 50).Value = objDataReaderKo.Item("KDPOS").ToString
                .Add(":pText03", OracleType.VarChar, 50).Value = objDataReaderKo.Item("MANDT").ToString
                .Add(":pText04", OracleType.VarChar, 50).Value = objDataReaderKo.Item("FERTH").ToString
            End With
            iRowsAffected = objOracleCommand3.ExecuteNonQuery()
            objOracleCommand3.Dispose()
            '---------------------------Nest - Insert
            Dim strCmd4 As String
            Dim objOracleCommand4 As OracleCommand
            strCmd4 = "Insert Into Nest (" & _
                      "Filename, " & _
                      "NestStatus" & _
                      ") Values(" & _
                      ":pFilename, " & _
                      ":pNestStatus" & _
                      ")"
            objOracleCommand4 = New OracleCommand(strCmd4, _objCamConnection)
            objOracleCommand4.Transaction = objOracleTransaction
            With objOracleCommand4.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strAUFNR
                .Add(":pNestStatus", OracleType.Int16).Value = 0
            End With
            iRowsAffected = objOracleCommand4.ExecuteNonQuery()
            objOracleCommand4.Dispose()
            '---------------------------SAP-Verschachtelung: Drucklauf
            Dim strSapCmd As String
            Dim objOracleSapCommand As OracleCommand
            Dim objOracleSapDataReader As OracleDataReader
            'SAP - Teilereihenfolge des Auftrags auslesen.
            strSapCmd = "Select * From NC_PO Where AUFNR = :pAUFNR"
            objOracleSapCommand = New OracleCommand(strSapCmd, _objSapConnection)
            With objOracleSapCommand.Parameters
                .Add(":pAUFNR", OracleType.VarChar, 12).Value = strAUFNR
            End With
            objOracleSapDataReader = objOracleSapCommand.ExecuteReader

            Do While objOracleSapDataReader.Read
                Dim strQuery As String = "INSERT INTO NestOrd (OrdFilename, OrdPrtFilename, OrdAsmFilename, OrdDataType, OrdPrtMaterial, OrdPrtPriority, OrdPrtCount, OrdPrtPrgCount, OrdPrtProCount, OrdPrtWaste) VALUES (:pOrdFilename, :pOrdPrtFilename, :pOrdAsmFilename, :pOrdDataType, :pOrdPrtMaterial, :pOrdPrtPriority, :pOrdPrtCount, :pOrdPrtPrgCount, :pOrdPrtProCount, :pOrdPrtWaste)"
                Dim objOracleNestOrdCommand As OracleCommand
                objOracleNestOrdCommand = New OracleCommand(strQuery, _objCamConnection)
                objOracleNestOrdCommand.Transaction = objOracleTransaction
                With objOracleNestOrdCommand.Parameters
                    ' Each NestOrd row links the order to one part with a fixed priority of 50,
                    ' OrdPrtCount taken from MENGE, and the program, production and waste counts
                    ' set to 0. CamOrdUpdate later reads these counters through CamNstOrdGet.
                    ' OrdPrtMaterial comes from the sheet keyed by the part's MATNR, which must
                    ' exist just as in CamPrtAdd.
                    .Add(":pOrdFilename", OracleType.VarChar, 255).Value = objOracleSapDataReader.Item("AUFNR").ToString
                    .Add(":pOrdPrtFilename", OracleType.VarChar, 255).Value = objOracleSapDataReader.Item("DOKNR").ToString
                    .Add(":pOrdAsmFilename", OracleType.VarChar, 255).Value = "_"
                    .Add(":pOrdDataType", OracleType.Int16).Value = _enumDatatype.Prt
                    .Add(":pOrdPrtMaterial", OracleType.VarChar, 50).Value = objHtSht(objOracleSapDataReader.Item("MATNR").ToString).Item("Material")
                    .Add(":pOrdPrtPriority", OracleType.Int16).Value = 50
                    .Add(":pOrdPrtCount", OracleType.Int32).Value = objOracleSapDataReader.Item("MENGE").ToString
                    .Add(":pOrdPrtPrgCount", OracleType.Int32).Value = 0
                    .Add(":pOrdPrtProCount", OracleType.Int32).Value = 0
                    .Add(":pOrdPrtWaste", OracleType.Int32).Value = 0
                End With
                iRowsAffected = objOracleNestOrdCommand.ExecuteNonQuery()
                objOracleNestOrdCommand.Dispose()
            Loop
            objOracleSapDataReader.Close()
            objOracleSapCommand.Dispose()

            ' The Cam rows are committed before the Sap status is written. If SapKoNcstatSet then
            ' throws, the catch tries to roll back the committed transaction, ignores any error
            ' from that, and rethrows. The order then exists in Cam while NC_KO keeps its old
            ' NCSTAT, and the next run takes the CamOrdUpdate path for it.
            objOracleTransaction.Commit()

            SapKoNcstatSet(strAUFNR, _enumKoNCSTAT.EIGP)

            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamOrdUpdate(ByRef objDataReaderKo As OracleDataReader, ByRef objHtKo As Hashtable) As Boolean
        ' CamOrdUpdate reports Cam nesting progress back to NC_PO, NC_BL and NC_KO for an order
        ' that already exists in Cam. For each NC_PO part it reads the part's NcData, its NestOrd
        ' counters and its grouped programs. It writes a per-part status through SapKoPoBLSet and
        ' records which kind of status occurred as a bit in strNCSTAT_Fertig.
        Dim strAUFNR As String = objDataReaderKo.Item("AUFNR").ToString
        Dim strISTAT As String = objDataReaderKo.Item("ISTAT").ToString
        Dim strNCSTAT As String = objDataReaderKo.Item("NCSTAT").ToString

        ' strNCSTAT_Fertig is a String that holds a number. Each Or converts it to a number and
        ' back, so it collects the flags 1 (nothing produced yet), 2 (incomplete) and 4
        ' (complete).
        Dim strNCSTAT_Fertig As String = 0
        'SAP - Teilereihenfolge des Auftrags auslesen.
        Dim strPoCmd As String = "Select * From NC_PO Where AUFNR = :pAUFNR"
        Dim objOracleCommand As OracleCommand = New OracleCommand(strPoCmd, _objSapConnection)
        With objOracleCommand.Parameters
            .Add(":pAUFNR", OracleType.VarChar, 12).Value = strAUFNR
        End With
        Dim objOracleDataReader As OracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read

            Dim strPoDOKNR As String = objOracleDataReader.Item("DOKNR").ToString
            Dim strPoVORNR As String = objOracleDataReader.Item("VORNR").ToString

            Dim hstPoNcData As Hashtable = CamNcDataGet(strPoDOKNR)
            Dim hstNcOrdData As Hashtable = CamNstOrdGet(strAUFNR, strPoDOKNR)
            Dim hstNcOrdSht As Hashtable = CamNstOrdShtGet(strAUFNR, strPoDOKNR)
            ' A missing NestOrd column returns Nothing, which converts to 0. A part without a
            ' NestOrd row therefore takes the first branch below, with zero counts.
            Dim iOrdPrtCount As Long = hstNcOrdData("OrdPrtCount")
            Dim iOrdPrtPrgCount As Long = hstNcOrdData("OrdPrtPrgCount")
            Dim iOrdPrtProCount As Long = hstNcOrdData("OrdPrtProCount")
            Dim iOrdPrtWaste As Long = hstNcOrdData("OrdPrtWaste")

            'SAP Auftragsstatus: FREI und EIGP
            '                    RÜCK
            If (iOrdPrtProCount = 0) Then
                'Cam-seitig ist noch kein Ausschussbogen vorhanden.
                strNCSTAT_Fertig = (strNCSTAT_Fertig Or 1)
                SapKoPoBLSet(strAUFNR, strPoDOKNR, strPoVORNR, _enumPoNCSTAT.EIGP, iOrdPrtProCount, iOrdPrtWaste, hstNcOrdSht)
            ElseIf (iOrdPrtCount <= iOrdPrtPrgCount And iOrdPrtPrgCount = iOrdPrtProCount) Then
                'Cam-seitige Ausschussbögen sind ausreichend vorhanden.
                strNCSTAT_Fertig = (strNCSTAT_Fertig Or 4)
                SapKoPoBLSet(strAUFNR, strPoDOKNR, strPoVORNR, _enumPoNCSTAT.RUECK, iOrdPrtProCount, iOrdPrtWaste, hstNcOrdSht)
            Else
                'Cam-seitige Ausschussbögen sind ungenügend.
                strNCSTAT_Fertig = (strNCSTAT_Fertig Or 2)
                SapKoPoBLSet(strAUFNR, strPoDOKNR, strPoVORNR, _enumPoNCSTAT.TRUEC, iOrdPrtProCount, iOrdPrtWaste, hstNcOrdSht)
            End If
            ' This check runs after SapKoPoBLSet, so SPER replaces the part status just written
            ' whenever the part's NestStatus has bit 4 set. If the part has no NcData row, the
            ' lookup returns Nothing, the And gives 0, and no SPER is written.
            If (hstPoNcData("NestStatus") And 4) = 4 Then
                'Teilereihenfolge ist bereits anderweitig verschachtelt worden. Drucklauf-Sperre setzen.
                SapPoNcstatSet(strAUFNR, strPoDOKNR, _enumPoNCSTAT.SPER)
            End If
        Loop
        objOracleDataReader.Close()

        ' The order status comes from the collected flags. A value of 0 (no NC_PO rows) or 1 gives
        ' EIGP, exactly 4 gives RÜCK, and any mix such as 1 Or 4 = 5, or any 2, gives TRÜC. A RÜCK
        ' order is left out of OrdUpdate's query from then on.
        If (strNCSTAT_Fertig = 0 Or strNCSTAT_Fertig = 1) Then
            'Noch keine Verschachtelung abgeschlossen. Bei SAP den Auftragsstatus auf "EIGP" setzen.
            SapKoNcstatSet(strAUFNR, _enumKoNCSTAT.EIGP)
        ElseIf (strNCSTAT_Fertig = 4) Then
            'Alle Verschachtelungen sind abgeschlossen. Bei SAP den Auftragsstatus auf "RÜCK" setzen.
            SapKoNcstatSet(strAUFNR, _enumKoNCSTAT.RUECK)
        Else
            SapKoNcstatSet(strAUFNR, _enumKoNCSTAT.TRUEC)
        End If

        ' objHtKo is the order's own NcData. When bit 2 of its NestStatus is set, SPER is written
        ' after, and so over, the status chosen above. CamOrdLocked turns NestStatus 0, 1, 4 and 5
        ' into 2, 3, 6 and 7, so an order locked that way has this bit.
        If (objHtKo("NestStatus") And 2) = 2 Then
            'Auftrag ist bereits anderweitig verschachtelt worden. Drucklauf-Sperre setzen.
            SapKoNcstatSet(strAUFNR, _enumKoNCSTAT.SPER)
        End If
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function SapKoPoBLSet(ByVal strKoAUFNR As String, _
                                  ByVal strPoDOKNR As String, _
                                  ByVal strPoVORNR As String, _
                                  ByVal strPoNCSTAT As String, _
                                  ByVal intPoISTMENGE As Integer, _
                                  ByVal intPoAUSSCHUSS As Integer, _
                                  ByRef objHtOrdSht As Hashtable) As Boolean
        ' All writes for one part happen in one Sap transaction. The NC_PO row always gets its
        ' status, produced count and waste. Then an NC_BL row is added for each of the part's
        ' programs that has at least one nested part and no NC_BL row yet for the same AUFNR,
        ' VORNR and program name (ZKRIT). Existing NC_BL rows are never changed.
        Dim objOracleTransaction As OracleTransaction = _objSapConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            '------------------------------------------------------NC_PO Abfrage
            Dim intNoOfRecords As Integer = 0
            Dim strNcPoCmd As String
            Dim objOraclePoCommand As OracleCommand

            Dim hstNcOrdShtV As Hashtable

            Dim strNcBLNcstat As String
            Dim bolNcBLExists As Boolean

            Dim objOracleNcBLCommand As OracleCommand
            Dim strNcBLCmd As String

            'NC_PO-Detail: Update
            strNcPoCmd = "Update NC_PO SET NCSTAT = :pNCSTAT, ISTMENGE = :pISTMENGE, AUSSCHUSS = :pAUSSCHUSS Where AUFNR = :pAUFNR And DOKNR = :pDOKNR"
            objOraclePoCommand = New OracleCommand(strNcPoCmd, _objSapConnection)
            objOraclePoCommand.Transaction = objOracleTransaction
            With objOraclePoCommand.Parameters
                .Add(":pNCSTAT", OracleType.VarChar, 4).Value = strPoNCSTAT
                .Add(":pISTMENGE", OracleType.Int16).Value = intPoISTMENGE
                .Add(":pAUSSCHUSS", OracleType.Int16).Value = intPoAUSSCHUSS
                .Add(":pAUFNR", OracleType.VarChar, 12).Value = strKoAUFNR
                .Add(":pDOKNR", OracleType.VarChar, 25).Value = strPoDOKNR
            End With
            intNoOfRecords = objOraclePoCommand.ExecuteNonQuery()
            objOraclePoCommand.Dispose()
            'Unter Berücksichtigung der Rot-Meldung diese auch freigeben.
            strNcBLNcstat = _enumBlNCSTAT.TRUEC
            If strPoNCSTAT = _enumBlNCSTAT.RUECK Then
                strNcBLNcstat = _enumBlNCSTAT.RUECK
            End If

            'In SQL-Statement wird der Verschachtelungs-Stand einer Programmgruppe ausgelesen.
            For Each hstNcOrdShtV In objHtOrdSht.Values
                'PrgPrtSum: Verschachtelte Teile nur hinzufügen, wenn mindestens 1 Teil verschachtelt wurde.
                If (hstNcOrdShtV("PrgPrtSum") > 0) Then
                    'NC_BL
                    strNcBLCmd = "Select Count(*) From NC_BL Where AUFNR = :pAUFNR And VORNR = :pVORNR And ZKRIT = :pZKRIT"
                    objOracleNcBLCommand = New OracleCommand(strNcBLCmd, _objSapConnection)
                    objOracleNcBLCommand.Transaction = objOracleTransaction
                    With objOracleNcBLCommand.Parameters
                        .Add(":pAUFNR", OracleType.VarChar, 12).Value = strKoAUFNR
                        .Add(":pVORNR", OracleType.VarChar, 4).Value = strPoVORNR
                        .Add(":pZKRIT", OracleType.VarChar, 255).Value = hstNcOrdShtV("PrgFilename")
                    End With
                    ' Count(*) turns into True for any existing row with the same order, operation
                    ' and program, and that program is then skipped.
                    bolNcBLExists = Convert.ToBoolean(objOracleNcBLCommand.ExecuteScalar)
                    objOracleNcBLCommand.Dispose()

                    If Not bolNcBLExists Then
                        strNcBLCmd = "Insert Into NC_BL (AUFNR, VORNR, MATNR, VBMENGE, ZKRIT, AUSSCHUSS, NCSTAT) Values(:pAUFNR, :pVORNR, :pMATNR, :pVBMENGE, :pZKRIT, :pAUSSCHUSS, :pNCSTAT)"
                        objOracleNcBLCommand = New OracleCommand(strNcBLCmd, _objSapConnection)
                        objOracleNcBLCommand.Transaction = objOracleTransaction
                        With objOracleNcBLCommand.Parameters
                            .Add(":pAUFNR", OracleType.VarChar, 12).Value = strKoAUFNR
                            .Add(":pVORNR", OracleType.VarChar, 4).Value = strPoVORNR
                            ' MATNR takes the program's sheet Filename. For sheets created by
                            ' ShtUpdate, that Filename is the NC_HLB MATNR. VBMENGE and AUSSCHUSS
                            ' take this program's summed counts from CamNstOrdShtGet.
                            .Add(":pMATNR", OracleType.VarChar, 18).Value = hstNcOrdShtV("PrgShtFilename")
                            .Add(":pVBMENGE", OracleType.Int16).Value = hstNcOrdShtV("PrgPrtSum")
                            .Add(":pZKRIT", OracleType.VarChar, 255).Value = hstNcOrdShtV("PrgFilename")
                            .Add(":pAUSSCHUSS", OracleType.Int16).Value = hstNcOrdShtV("PrgPrtWaste")
                            .Add(":pNCSTAT", OracleType.VarChar, 4).Value = strNcBLNcstat
                            If strNcBLNcstat = _enumBlNCSTAT.RUECK Then
                                strNcBLNcstat = _enumBlNCSTAT.TRUEC
                            End If
                        End With
                        intNoOfRecords = objOracleNcBLCommand.ExecuteNonQuery()
                        objOracleNcBLCommand.Dispose()
                    End If
                End If
            Next
            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamOrdLocked(ByVal strKoAUFNR As String) As Boolean
        'Auftrag in DB sperren.
        Dim objOracleTransaction As OracleTransaction = _objCamConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim iRowsAffected As Integer = 0
            '------------------Nest - Update
            Dim strCmd1 As String
            Dim objOracleCommand1 As OracleCommand
            strCmd1 = "UPDATE NEST n SET n.NestStatus=CASE n.NestStatus WHEN 0 THEN 2 WHEN 1 THEN 3 WHEN 4 THEN 6 WHEN 5 THEN 7 ELSE 2 END WHERE n.Filename = :pFilename AND n.NestStatus IN(0,1,4,5)"
            objOracleCommand1 = New OracleCommand(strCmd1, _objCamConnection)
            objOracleCommand1.Transaction = objOracleTransaction
            With objOracleCommand1.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strKoAUFNR
            End With
            iRowsAffected = objOracleCommand1.ExecuteNonQuery()
            objOracleCommand1.Dispose()
            '------------------Nest - Update
            Dim strCmd2 As String
            Dim objOracleCommand2 As OracleCommand
            strCmd2 = "UPDATE NEST n SET n.NestStatus=CASE n.NestStatus WHEN 0 THEN 2 WHEN 1 THEN 3 WHEN 4 THEN 6 WHEN 5 THEN 7 ELSE 2 END WHERE n.filename IN(Select p.PrgFilename From NestPrgPrt p Where  p.PrgOrdFilename = :pPrgOrdFilename) AND n.NestStatus IN(0,1,4,5)"
            objOracleCommand2 = New OracleCommand(strCmd2, _objCamConnection)
            objOracleCommand2.Transaction = objOracleTransaction
            With objOracleCommand2.Parameters
                .Add(":pPrgOrdFilename", OracleType.VarChar, 255).Value = strKoAUFNR
            End With
            iRowsAffected = objOracleCommand2.ExecuteNonQuery()
            objOracleCommand2.Dispose()
            '------------------Data - Update
            Dim strCmd3 As String
            Dim objOracleCommand3 As OracleCommand
            strCmd3 = "UPDATE Data n SET n.Released = 0 WHERE n.filename IN(Select p.PrgFilename From NestPrgPrt p Where  p.PrgOrdFilename = :pPrgOrdFilename)"
            objOracleCommand3 = New OracleCommand(strCmd3, _objCamConnection)
            objOracleCommand3.Transaction = objOracleTransaction
            With objOracleCommand3.Parameters
                .Add(":pPrgOrdFilename", OracleType.VarChar, 255).Value = strKoAUFNR
            End With
            iRowsAffected = objOracleCommand3.ExecuteNonQuery()
            objOracleCommand3.Dispose()

            objOracleTransaction.Commit()

            'SAP: Auftragsstatus Sperre
            SapKoNcstatSet(strKoAUFNR, _enumKoNCSTAT.SPER)

            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamOrdDelete(ByVal strKoAUFNR As String, ByRef objHtMachine As Hashtable) As Boolean
        ' The order's files and Data row are deleted first so that its programs no longer join to
        ' an existing order. The query then returns every program Data row (DataType 3) that is
        ' not linked through NestPrg and NestPrgPrt to any Data row, and each is deleted the same
        ' way. This also catches programs left unlinked by earlier deletions, not only those of
        ' this order.
        CamNcDataDelete(strKoAUFNR, objHtMachine)
        'Zugeordnete Sätze löschen: nach Programmgruppe
        Dim strCmd As String = "SELECT Data.Filename From Data WHERE (((DATA.DataType)=3) AND ((DATA.Filename) Not In (SELECT NestPrg.PrgFilename FROM (NestPrg INNER JOIN NestPrgPrt ON (NestPrg.PrgPrtFilename = NestPrgPrt.PrgPrtFilename) AND (NestPrg.PrgFilename = NestPrgPrt.PrgFilename)) INNER JOIN Data ON NestPrgPrt.PrgOrdFilename = Data.Filename)))"
        Dim objOracleCommand As OracleCommand = New OracleCommand(strCmd, _objCamConnection)
        ' The reader stays open while CamNcDataDelete runs its own commands and transactions on
        ' the same Cam connection. Each deleted program takes its machine from its own NcData row.
        Dim objOracleDataReader As OracleDataReader = objOracleCommand.ExecuteReader
        Do While objOracleDataReader.Read
            Dim strNcFilename As String = objOracleDataReader.Item("Filename").ToString

            CamNcDataDelete(strNcFilename, objHtMachine)
        Loop
        objOracleDataReader.Close()
        'SAP: Auftragsstatus Löschkennzeichen
        SapKoNcstatSet(strKoAUFNR, _enumKoNCSTAT.LOESC)
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function CamNcDataDelete(ByVal strFilename As String, ByRef objHtMachine As Hashtable) As Boolean
        Dim hstNcData As Hashtable = CamNcDataGet(strFilename)
        ' The machine comes from the record's NcData row, and its folders come from the machine
        ' table. If there is no NcData row, or the machine is not in the table, these lookups
        ' throw before any file or row is deleted.
        Dim strMachine As String = hstNcData("Machine")
        Dim strMachineJobPfad As String = objHtMachine(strMachine).Item("DirJob")
        Dim strMachineNcPfad As String = objHtMachine(strMachine).Item("DirNc")

        ' A folder is searched only if it is non-empty, exists, and contains no '*'. Its parent
        ' must not be the system drive root, and its path must not contain the Windows or system
        ' root folder, compared in lower case. With SystemDrive C:, for example, the folder C:\Job
        ' has the parent "c:\" and is skipped.
        Dim strSystemDrive As String = (Environment.GetEnvironmentVariable("SystemDrive") & "\").ToLower()
        Dim strSystemRoot As String = (Environment.GetEnvironmentVariable("SystemRoot")).ToLower()
        Dim strWinDir As String = (Environment.GetEnvironmentVariable("WinDir")).ToLower()
        ' An empty Filename, or one containing '*', skips the file deletion, because the search
        ' pattern would then match more than this record's files. The Data row is still deleted
        ' below.
        If (strFilename.Length > 0) And (strFilename.IndexOf("*") = -1) Then
            ' The hashtable merges the matches from both folders. A file found twice, for example
            ' when the job and NC folder are the same, is deleted only once.
            Dim hstFileDelete As New Hashtable(StringComparer.OrdinalIgnoreCase)
            If (strMachineJobPfad.Length > 0) And (Directory.Exists(strMachineJobPfad)) And (strMachineJobPfad.IndexOf("*") = -1) And (Path.GetDirectoryName(strMachineJobPfad).ToLower() <> strSystemDrive) And (strMachineJobPfad.ToLower().IndexOf(strSystemRoot) = -1) And (strMachineJobPfad.ToLower().IndexOf(strWinDir) = -1) Then
                ' The pattern is the Filename plus ".*", so Filename 4711 matches 4711.dxf and
                ' 4711.txt but not 47110.dxf.
                For Each strFilenameTmp As String In Directory.GetFiles(strMachineJobPfad, strFilename & ".*")
                    If Not hstFileDelete.ContainsKey(strFilenameTmp) Then
                        hstFileDelete.Add(strFilenameTmp, strFilenameTmp)
                    End If
                Next
            End If
            If (strMachineNcPfad.Length > 0) And (Directory.Exists(strMachineNcPfad)) And (strMachineNcPfad.IndexOf("*") = -1) And (Path.GetDirectoryName(strMachineNcPfad).ToLower() <> strSystemDrive) And (strMachineNcPfad.ToLower().IndexOf(strSystemRoot) = -1) And (strMachineNcPfad.ToLower().IndexOf(strWinDir) = -1) Then
                For Each strFilenameTmp As String In Directory.GetFiles(strMachineNcPfad, strFilename & ".*")
                    If Not hstFileDelete.ContainsKey(strFilenameTmp) Then
                        hstFileDelete.Add(strFilenameTmp, strFilenameTmp)
                    End If
                Next
            End If
            For Each strFilenameTmp As String In hstFileDelete.Keys
                File.Delete(strFilenameTmp)
            Next
        End If

        'Cad-datei löschen
        Dim objOracleTransaction As OracleTransaction = _objCamConnection.BeginTransaction(IsolationLevel.ReadCommitted)
        ' This transaction deletes only the Data row whose Filename matches. The files are already
        ' gone at this point, so a failure here leaves the row without its files.
        Try
            Dim iRowsAffected As Integer = 0
            Dim strCmd As String
            Dim objOracleCommand As OracleCommand
            strCmd = "Delete From Data Where Filename = :pFilename"
            objOracleCommand = New OracleCommand(strCmd, _objCamConnection)
            objOracleCommand.Transaction = objOracleTransaction
            With objOracleCommand.Parameters
                .Add(":pFilename", OracleType.VarChar, 255).Value = strFilename
            End With
            iRowsAffected = objOracleCommand.ExecuteNonQuery()
            objOracleCommand.Dispose()
            objOracleTransaction.Commit()
            Return True
        Catch ex As Exception
            'Rollback
            Try
                objOracleTransaction.Rollback()
            Catch
            End Try
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function ReadXmlCfgToHashTable() As Hashtable
        Try
            ' ReadXmlCfgToHashTable reads <assembly name>_config.xml from the program folder into
            ' a flat, case-insensitive map. The key is the last element name seen and the value
            ' the last text seen. They are stored at each end tag unless the key already exists,
            ' so the first occurrence wins. Nesting is ignored, and an element without text takes
            ' the previous element's text.
            Dim strPath As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & "_config.xml"
            Dim hstXml As New Hashtable(StringComparer.OrdinalIgnoreCase)
            Dim objXml As New XmlTextReader(strPath)
            ' With no resolver set, external resources the file refers to, such as an external
            ' DTD, are not loaded.
            objXml.XmlResolver = Nothing
            Dim strKey As String = ""
            Dim strVal As String = ""
            Do While objXml.Read()
                Select Case objXml.NodeType
                    Case XmlNodeType.Element
                        strKey = objXml.Name
                    Case XmlNodeType.Text
                        strVal = objXml.Value
                    Case XmlNodeType.EndElement
                        ' For <cfg><LogWrite>1</LogWrite></cfg>, the pair LogWrite = 1 is stored
                        ' at </LogWrite>. At </cfg> the key is still LogWrite, which already
                        ' exists, so nothing is added.
                        If Not hstXml.ContainsKey(strKey) Then hstXml.Add(strKey, strVal)
                End Select
            Loop
            objXml.Close()
            Return hstXml
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub ShellExecute(ByVal strProcessPath As String)
        Try
            ' The method opens the file with the program associated with its type, through the
            ' shell's "open" verb. A missing file is ignored. Errors go to a message box rather
            ' than to LogWrite, which calls this method and could reach it again.
            If Not File.Exists(strProcessPath) Then
                Exit Sub
            End If
            Dim objProcess As New Process
            objProcess.StartInfo.FileName = strProcessPath
            objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            objProcess.StartInfo.UseShellExecute = True
            objProcess.StartInfo.Verb = "open"
            objProcess.Start()
        Catch ex As Exception
            Dim objType As Type = MethodInfo.GetCurrentMethod().DeclaringType
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, objType.FullName & " / " & MethodInfo.GetCurrentMethod().Name & " / " & objType.Assembly.Location)
        End Try
    End Sub
End Class
