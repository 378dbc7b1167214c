' Loads DXF file names from a directory into a local part table (UltraGrid1, kept in an XML file)
' and turns selected parts into order header rows (NC_KO) with position rows (NC_PO) in an
' Oracle-backed DataSet shown in grids 2 to 4. Form1_Load reads paths and the connection string
' from an XML file beside the executable, restores window, toolbar, dock and grid layouts from the
' user settings directory, and then calls DataLoad, which rebuilds _objDataSet and its adapters
' from five tables. Toolbar tools (F3 and F5 to F8 by default) run DxfLoad, DataLoad, OrderAdd,
' DataStatus and DataSave, and most of them first push pending grid edits into the tables.
' DataSave writes every table back through its adapter, runs an optional follow-up program and
' reloads. FormClosed saves the part table and then either saves the layouts or, after
' Ctrl+Alt+F4, deletes them.
Imports System.Reflection

Public Class Form1

    ''' <summary>
    ''' File the UltraGrid1 part table is read from at load and written to on close; like
    ''' _strDirPrtDxf, _strDirDxf and _strProcessAfterSaveData it comes from the application XML
    ''' config through clsCom.PathReplacePlaceholder, while _strCnnStr and _strSapMandt are taken as
    ''' read.
    ''' </summary>
    Private _strFilePrtXml As String = ""
    ''' <summary>
    ''' Source directory of part DXF files: DxfLoad lists the *.dxf files here, and OrderPartAdd
    ''' copies from here into _strDirDxf under the document name.
    ''' </summary>
    Private _strDirPrtDxf As String = ""
    Private _strCnnStr As String = ""
    Private _strDirDxf As String = ""
    Private _strSapMandt As String = ""
    ''' <summary>
    ''' Program that is run and waited for after a save; when no file exists at this path, DataSave
    ''' skips both the run and the reload.
    ''' </summary>
    Private _strProcessAfterSaveData As String = ""
    ''' <summary>
    ''' Full path of the user-scoped settings file; the next field holds its directory, which also
    ''' holds the DM, TB and UG1 to UG4 layout XML files.
    ''' </summary>
    Private _strUserCfgFile As String = ""
    Private _strUserCfgDir As String = ""
    ''' <summary>
    ''' Set by Ctrl+Alt+F4 just before closing, so that FormClosed deletes the settings and layout
    ''' files instead of saving them.
    ''' </summary>
    Private _bolUserCfgRemove As Boolean = False
    Private _bolView As Boolean = False
    ''' <summary>
    ''' One adapter per table, recreated by each DataLoad call and reused by DataSave to write
    ''' changes back, so they stay paired with the tables of the current _objDataSet.
    ''' </summary>
    Private _objDaBL As OracleClient.OracleDataAdapter = Nothing
    Private _objDaHLB As OracleClient.OracleDataAdapter = Nothing
    Private _objDaKO As OracleClient.OracleDataAdapter = Nothing
    Private _objDaPO As OracleClient.OracleDataAdapter = Nothing
    Private _objDaUP As OracleClient.OracleDataAdapter = Nothing
    ''' <summary>
    ''' Holds NC_KO, NC_PO, NC_BL, NC_HLB and NC_UPDATE with their keys and relations; it is
    ''' replaced as a whole by each DataLoad, so unsaved changes in the old instance are dropped.
    ''' </summary>
    Private _objDataSet As DataSet = Nothing
    ''' <summary>
    ''' Drop-down contents and status codes used by DataLoad, OrderAdd, OrderPartAdd, DataStatus and
    ''' DxfLoad. The code reads them by index (index 0 for new rows, index 4 of _arrKO_ISTAT in the
    ''' deletion rule), so reordering an array changes behaviour.
    ''' </summary>
    Private _arrMODELLART() As String = {"GSONDER", "GSTANDARD"}
    Private _arrARBPL() As String = {"TCL3030 S840D"}
    Private _arrKO_ISTAT() As String = {"FREI", "SPER", "RÜCK", "TABG", "LÖKZ"}
    Private _arrPO_ISTAT() As String = {"FREI", "TRÜC", "RÜCK"}
    Private _arrKO_NCSTAT() As String = {"FREI", "EIGP", "TRÜC", "RÜCK", "SPER", "LÖKZ"}
    Private _arrPO_NCSTAT() As String = {"FREI", "EIGP", "TRÜC", "RÜCK", "SPER"}
    ''' <summary>
    ''' Single shared generator for the random quantities, RSNUM values, order reference fields and
    ''' the NC_HLB row picked in DxfLoad.
    ''' </summary>
    Private _Random As Random = New Random

    ''' <summary>
    ''' The part table is committed and written on each close, including the Ctrl+Alt+F4 case, so
    ''' that branch discards only settings and layouts and keeps the part rows.
    ''' </summary>
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            'Daten übernehen
            UltraGrid1.UpdateData()
            ' The DataSource is the DataTable built in Form1_Load; when the grid has no data
            ' source, nothing is written.
            Dim objDTPrt As DataTable = UltraGrid1.DataSource
            If (Not objDTPrt Is Nothing) Then
                objDTPrt.WriteXml(_strFilePrtXml)
            End If
            'Konfigurationen speichern
            Dim strDockManagerConfigFile As String = _strUserCfgDir & "\DM.xml"
            Dim strToolbarsManagerConfigFile As String = _strUserCfgDir & "\TB.xml"
            'Konfigurationen löschen?
            If (_bolUserCfgRemove) Then
                'Konfigurationsdatei löschen
                If (System.IO.File.Exists(_strUserCfgFile)) Then
                    ' This is the user.config file behind My.Settings, so the saved window state,
                    ' location and size go with it.
                    System.IO.File.Delete(_strUserCfgFile)
                End If
                'DM.xml löschen
                If (System.IO.File.Exists(strDockManagerConfigFile)) Then
                    System.IO.File.Delete(strDockManagerConfigFile)
                End If
                'TB.xml löschen
                If (System.IO.File.Exists(strToolbarsManagerConfigFile)) Then
                    System.IO.File.Delete(strToolbarsManagerConfigFile)
                End If
                'UG1.xml löschen
                If (System.IO.File.Exists(_strUserCfgDir & "\UG1.xml")) Then
                    System.IO.File.Delete(_strUserCfgDir & "\UG1.xml")
                End If
                'UG2.xml löschen
                If (System.IO.File.Exists(_strUserCfgDir & "\UG2.xml")) Then
                    System.IO.File.Delete(_strUserCfgDir & "\UG2.xml")
                End If
                'UG3.xml löschen
                If (System.IO.File.Exists(_strUserCfgDir & "\UG3.xml")) Then
                    System.IO.File.Delete(_strUserCfgDir & "\UG3.xml")
                End If
                'UG4.xml löschen
                If (System.IO.File.Exists(_strUserCfgDir & "\UG4.xml")) Then
                    System.IO.File.Delete(_strUserCfgDir & "\UG4.xml")
                End If
            Else
                ' These values are read back in Form1_Load on the next start.
                With My.Settings
                    .Form1_WindowState = Me.WindowState
                    .Form1_Location = Me.Location
                    .Form1_Size = Me.Size
                    ' A window closed minimized is kept as a normal one at its restored place.
                    If Me.WindowState = FormWindowState.Minimized Then
                        .Form1_WindowState = FormWindowState.Normal
                        .Form1_Location = Me.RestoreBounds.Location
                        .Form1_Size = Me.RestoreBounds.Size
                    End If
                End With
                ' Layouts go into the user settings directory resolved in Form1_Load. UG1.xml is
                ' read back in Form1_Load, and UG2 to UG4 are read back only in DataLoad(True).
                Me.UltraDockManager1.SaveAsXML(strDockManagerConfigFile)
                Me.UltraToolbarsManager1.SaveAsXml(strToolbarsManagerConfigFile, True)
                'Konfigurationsoptionen speichern
                UltraGrid1.DisplayLayout.SaveAsXml(_strUserCfgDir & "\UG1.xml", Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                UltraGrid2.DisplayLayout.SaveAsXml(_strUserCfgDir & "\UG2.xml", Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                UltraGrid3.DisplayLayout.SaveAsXml(_strUserCfgDir & "\UG3.xml", Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                UltraGrid4.DisplayLayout.SaveAsXml(_strUserCfgDir & "\UG4.xml", Infragistics.Win.UltraWinGrid.PropertyCategories.All)
            End If
        Catch ex As Exception
            ' Each event handler of this form ends in this catch. The message shows the error and
            ' stack trace, and the title names the declaring type, the current method and the
            ' assembly file, so exceptions are reported rather than propagated.
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            ' And does not short-circuit here, so all three tests run; the shortcut needs F4 with
            ' both Alt and Control held.
            If e.KeyCode = Keys.F4 And e.Alt = True And e.Control = True Then
                _bolUserCfgRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Pfad der settings einlesen
            _strUserCfgFile = GetUserCfgFile()
            _strUserCfgDir = GetUserCfgDir()
            'User.config laden
            With My.Settings
                'Fenstergröße und Position Laden
                Me.WindowState = .Form1_WindowState
                ' A Point or Size compared with Nothing is compared with its empty value, so a
                ' stored location of (0, 0) or size of (0, 0) is not applied and the form keeps
                ' its current value.
                If (.Form1_Location <> Nothing) Then
                    Me.Location = .Form1_Location
                End If
                If (.Form1_Size <> Nothing) Then
                    Me.Size = .Form1_Size
                End If
            End With
            'Userverzeichnis anlegen
            If (Not System.IO.Directory.Exists(_strUserCfgDir)) Then
                System.IO.Directory.CreateDirectory(_strUserCfgDir)
            End If
            'Anwendungs Konfigurationen einlesen
            Dim objHashTable As Hashtable = ReadXmlCfgToHashTable()
            _strFilePrtXml = clsCom.PathReplacePlaceholder(objHashTable("FilePrtXlm").ToString)
            _strDirPrtDxf = clsCom.PathReplacePlaceholder(objHashTable("DirPrtDxf").ToString)
            _strCnnStr = objHashTable("CnnStr").ToString
            _strDirDxf = clsCom.PathReplacePlaceholder(objHashTable("DirDxf").ToString)
            _strProcessAfterSaveData = clsCom.PathReplacePlaceholder(objHashTable("ProcessAfterSaveData").ToString)
            _strSapMandt = objHashTable("SapMandt").ToString
            'Toolbars des UltraToolbarsManagers anlegen
            With Me.UltraToolbarsManager1
                Dim strToolbarsManagerConfigFile As String = _strUserCfgDir & "\TB.xml"
                ' A saved toolbar layout replaces the default set, and ToolClick reacts only to
                ' the five keys created below, so a TB.xml must keep them.
                If (System.IO.File.Exists(strToolbarsManagerConfigFile)) Then
                    .LoadFromXml(strToolbarsManagerConfigFile)
                Else
                    'Tools anlegen
                    .Tools.Add(New Infragistics.Win.UltraWinToolbars.ButtonTool("DxfLoad"))
                    ' Each default tool shows only text, and its caption names the shortcut key;
                    ' the toolbar further down lists DataStatus before OrderAdd, the reverse of
                    ' the order in which they are created.
                    .Tools("DxfLoad").CustomizedDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
                    .Tools("DxfLoad").CustomizedCaption = "DXF laden F3"
                    .Tools("DxfLoad").SharedProps.Shortcut = Shortcut.F3
                    .Tools.Add(New Infragistics.Win.UltraWinToolbars.ButtonTool("DataLoad"))
                    .Tools("DataLoad").CustomizedDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
                    .Tools("DataLoad").CustomizedCaption = "Daten laden F5"
                    .Tools("DataLoad").SharedProps.Shortcut = Shortcut.F5
                    .Tools.Add(New Infragistics.Win.UltraWinToolbars.ButtonTool("OrderAdd"))
                    .Tools("OrderAdd").CustomizedDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
                    .Tools("OrderAdd").CustomizedCaption = "Auftrag hinzufügen F6"
                    .Tools("OrderAdd").SharedProps.Shortcut = Shortcut.F6
                    .Tools.Add(New Infragistics.Win.UltraWinToolbars.ButtonTool("DataStatus"))
                    .Tools("DataStatus").CustomizedDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
                    .Tools("DataStatus").CustomizedCaption = "Status setzen F7"
                    .Tools("DataStatus").SharedProps.Shortcut = Shortcut.F7
                    .Tools.Add(New Infragistics.Win.UltraWinToolbars.ButtonTool("DataUpdate"))
                    .Tools("DataUpdate").CustomizedDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
                    .Tools("DataUpdate").CustomizedCaption = "Daten speichern F8"
                    .Tools("DataUpdate").SharedProps.Shortcut = Shortcut.F8
                    'Toolbars anlegen
                    Dim objToolbar As Infragistics.Win.UltraWinToolbars.UltraToolbar = .Toolbars.AddToolbar("Std")
                    objToolbar.Visible = True
                    objToolbar.Tools.AddTool("DxfLoad")
                    objToolbar.Tools.AddTool("DataLoad")
                    objToolbar.Tools.AddTool("DataStatus")
                    objToolbar.Tools.AddTool("OrderAdd")
                    objToolbar.Tools.AddTool("DataUpdate")
                End If
            End With
            'Datatable anlegen
            Dim objDTPrt As DataTable = New DataTable("Prt")
            With objDTPrt
                .Columns.Add("DIS", GetType(String)).Caption = "DIS"
                .Columns.Add("IPT", GetType(Integer)).Caption = "IPT"
                .Columns.Add("MATNR", GetType(String)).Caption = "MATNR"
                .Columns.Add("MAKTX", GetType(String)).Caption = "MAKTX"
                .Columns.Add("ZBEZ2", GetType(String)).Caption = "ZBEZ2"
                .Columns.Add("SLTKZ", GetType(String)).Caption = "SLTKZ"
                .Columns.Add("MODELLART", GetType(String)).Caption = "MODELLART"
                .Columns.Add("RSNUM", GetType(Long)).Caption = "RSNUM"
                .Columns.Add("ARBPL", GetType(String)).Caption = "ARBPL"
                Dim objPrimaryKey(0) As DataColumn
                objPrimaryKey(0) = .Columns(0)
                .PrimaryKey = objPrimaryKey
            End With
            'xml visualisieren
            If (System.IO.File.Exists(_strFilePrtXml)) Then
                ' ReadXml fills the columns defined above from the file saved at the last close;
                ' without that file the table starts empty.
                objDTPrt.ReadXml(_strFilePrtXml)
            End If
            'DataGrid1 laden
            With UltraGrid1
                .Text = ""
                ' The fixed add row at the top lets parts also be entered by hand.
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                .DataSource = objDTPrt
                Dim strGridConfigFile As String
                strGridConfigFile = _strUserCfgDir & "\UG1.xml"
                If (System.IO.File.Exists(strGridConfigFile)) Then
                    ' The saved layout is applied after DataSource is set, once the bound columns
                    ' exist in the band.
                    .DisplayLayout.LoadFromXml(strGridConfigFile, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                End If
            End With
            'UltraDockManager laden
            With Me.UltraDockManager1
                Dim strDockManagerConfigFile As String = _strUserCfgDir & "\DM.xml"
                ' Without DM.xml the dock manager gets default captions, and this branch indexes
                ' three control panes.
                If (System.IO.File.Exists(strDockManagerConfigFile)) Then
                    'Konfiguration laden
                    .LoadFromXML(strDockManagerConfigFile)
                Else
                    'Standard konfiguration
                    .ShowCloseButton = False
                    .ControlPanes(0).Text = "Teile"
                    .ControlPanes(1).Text = "Bleche"
                    .ControlPanes(2).Text = "Aktualisierung"
                End If
            End With
            'Daten laden
            DataLoad(True)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    Private Sub UltraGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            ' ElementFromPoint finds the grid UI element under the mouse in the grid's client
            ' coordinates; only a hit on a row selector leads to a commit.
            Dim objUiElement As Infragistics.Win.UIElement = UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            'Row updaten wenn im Rowselectorbereich geklickt wird und der Row Dirty ist
            If Not objUiElement Is Nothing Then
                If TypeOf objUiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                    ' Commits ActiveRow, whichever selector was hit: an existing row only when it
                    ' has changes, and the add row only once something was entered, so clicking
                    ' the untouched template row creates no empty record. Update moves the row
                    ' into the bound DataTable; the database is written only in DataSave.
                    If (UltraGrid1.ActiveRow.DataChanged And Not UltraGrid1.ActiveRow.IsAddRow) Or (UltraGrid1.ActiveRow.IsAddRow And Not UltraGrid1.ActiveRow.IsUnmodifiedTemplateAddRow) Then
                        UltraGrid1.ActiveRow.Update()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Same commit rule as for UltraGrid1, here for the NC_HLB grid.
    ''' </summary>
    Private Sub UltraGrid2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid2.MouseDown
        Try
            Dim objUiElement As Infragistics.Win.UIElement = UltraGrid2.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            'Row updaten wenn im Rowselectorbereich geklickt wird und der Row Dirty ist
            If Not objUiElement Is Nothing Then
                If TypeOf objUiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                    If (UltraGrid2.ActiveRow.DataChanged And Not UltraGrid2.ActiveRow.IsAddRow) Or (UltraGrid2.ActiveRow.IsAddRow And Not UltraGrid2.ActiveRow.IsUnmodifiedTemplateAddRow) Then
                        UltraGrid2.ActiveRow.Update()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Same commit rule, here for the NC_UPDATE grid.
    ''' </summary>
    Private Sub UltraGrid3_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid3.MouseDown
        Try
            Dim objUiElement As Infragistics.Win.UIElement = UltraGrid3.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            'Row updaten wenn im Rowselectorbereich geklickt wird und der Row Dirty ist
            If Not objUiElement Is Nothing Then
                If TypeOf objUiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                    If (UltraGrid3.ActiveRow.DataChanged And Not UltraGrid3.ActiveRow.IsAddRow) Or (UltraGrid3.ActiveRow.IsAddRow And Not UltraGrid3.ActiveRow.IsUnmodifiedTemplateAddRow) Then
                        UltraGrid3.ActiveRow.Update()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Same commit rule, here for the NC_KO grid, whose active row can also be an NC_PO child row.
    ''' </summary>
    Private Sub UltraGrid4_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid4.MouseDown
        Try
            Dim objUiElement As Infragistics.Win.UIElement = UltraGrid4.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            'Row updaten wenn im Rowselectorbereich geklickt wird und der Row Dirty ist
            If Not objUiElement Is Nothing Then
                If TypeOf objUiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                    If (UltraGrid4.ActiveRow.DataChanged And Not UltraGrid4.ActiveRow.IsAddRow) Or (UltraGrid4.ActiveRow.IsAddRow And Not UltraGrid4.ActiveRow.IsUnmodifiedTemplateAddRow) Then
                        UltraGrid4.ActiveRow.Update()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            'Event der Toolbar auswerten
            If e.Tool.Key = "DxfLoad" Then
                'Tool DxfLoad
                DxfLoad()
            ElseIf e.Tool.Key = "DataLoad" Then
                'Tool DataLoad
                DataLoad(False)
            ElseIf e.Tool.Key = "DataUpdate" Then
                'Tool DataUpdate
                DataSave()
            ElseIf e.Tool.Key = "DataStatus" Then
                'Tool DatAStatus
                DataStatus()
            ElseIf e.Tool.Key = "OrderAdd" Then
                'Tool OrderAdd
                OrderAdd()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole DataSet from the database: five tables filled by new adapters, primary
    ''' keys set by column position, three relations, then grids 2 to 4 bound and the drop-down
    ''' lists of grids 1 and 4 rebuilt. bolStart is True only from Form1_Load, which is the only
    ''' call that applies the saved grid layouts.
    ''' </summary>
    Private Sub DataLoad(ByVal bolStart As Boolean)
        Try
            Dim objPrimaryKey(0) As DataColumn
            Dim objFkFKPOBL_BL(1) As DataColumn
            Dim objFkFKPOBL_PO(1) As DataColumn
            Dim objFkFKKOPO_KO(0) As DataColumn
            Dim objFkFKKOPO_PO(0) As DataColumn
            Dim objFkFKHLBBL_HLB(0) As DataColumn
            Dim objFkFKHLBBL_BL(0) As DataColumn
            Dim strSelect As String
            ' The grids keep pointing at the old tables until they are rebound further down.
            _objDataSet = New DataSet("DB")
            'KO
            strSelect = "SELECT * FROM NC_KO"
            ' The adapter keeps this SELECT, and DataSave's command builders derive INSERT, UPDATE
            ' and DELETE statements from it.
            _objDaKO = New OracleClient.OracleDataAdapter(strSelect, _strCnnStr)
            _objDaKO.Fill(_objDataSet, "NC_KO")
            ' Keys are set by column position, so they depend on the column order that SELECT *
            ' returns; NC_KO is keyed on its first column.
            objPrimaryKey(0) = _objDataSet.Tables("NC_KO").Columns(0)
            _objDataSet.Tables("NC_KO").PrimaryKey = objPrimaryKey

            'PO
            strSelect = "SELECT * FROM NC_PO"
            _objDaPO = New OracleClient.OracleDataAdapter(strSelect, _strCnnStr)
            _objDaPO.Fill(_objDataSet, "NC_PO")
            ' NC_PO uses a two-column key made of its first two columns.
            Dim objPKPO(1) As DataColumn
            objPKPO(0) = _objDataSet.Tables("NC_PO").Columns(0)
            objPKPO(1) = _objDataSet.Tables("NC_PO").Columns(1)
            _objDataSet.Tables("NC_PO").PrimaryKey = objPKPO

            'BL
            strSelect = "SELECT * FROM NC_BL"
            _objDaBL = New OracleClient.OracleDataAdapter(strSelect, _strCnnStr)
            _objDaBL.Fill(_objDataSet, "NC_BL")
            ' NC_BL needs four key columns: the first three by position, plus ZKRIT by name.
            Dim objPKBL(3) As DataColumn
            objPKBL(0) = _objDataSet.Tables("NC_BL").Columns(0)
            objPKBL(1) = _objDataSet.Tables("NC_BL").Columns(1)
            objPKBL(2) = _objDataSet.Tables("NC_BL").Columns(2)
            objPKBL(3) = _objDataSet.Tables("NC_BL").Columns("ZKRIT")
            _objDataSet.Tables("NC_BL").PrimaryKey = objPKBL

            'HLB
            strSelect = "SELECT * FROM NC_HLB"
            _objDaHLB = New OracleClient.OracleDataAdapter(strSelect, _strCnnStr)
            _objDaHLB.Fill(_objDataSet, "NC_HLB")
            Dim objPKHLB(0) As DataColumn
            objPKHLB(0) = _objDataSet.Tables("NC_HLB").Columns(0)
            _objDataSet.Tables("NC_HLB").PrimaryKey = objPKHLB

            'UPDATE
            strSelect = "SELECT * FROM NC_UPDATE"
            _objDaUP = New OracleClient.OracleDataAdapter(strSelect, _strCnnStr)
            _objDaUP.Fill(_objDataSet, "NC_UPDATE")
            Dim objPKUP(0) As DataColumn
            objPKUP(0) = _objDataSet.Tables("NC_UPDATE").Columns(0)
            _objDataSet.Tables("NC_UPDATE").PrimaryKey = objPKUP

            'Relations

            'FK_KOPO
            objFkFKKOPO_KO(0) = _objDataSet.Tables("NC_KO").Columns(0)
            objFkFKKOPO_PO(0) = _objDataSet.Tables("NC_PO").Columns(0)
            _objDataSet.Relations.Add("FK_KOPO", objFkFKKOPO_KO, objFkFKKOPO_PO)

            'FK_POBL
            objFkFKPOBL_PO(0) = _objDataSet.Tables("NC_PO").Columns(0)
            objFkFKPOBL_PO(1) = _objDataSet.Tables("NC_PO").Columns(1)
            objFkFKPOBL_BL(0) = _objDataSet.Tables("NC_BL").Columns(0)
            objFkFKPOBL_BL(1) = _objDataSet.Tables("NC_BL").Columns(1)
            _objDataSet.Relations.Add("FK_POBL", objFkFKPOBL_PO, objFkFKPOBL_BL)

            'FK_HLBBL
            objFkFKHLBBL_HLB(0) = _objDataSet.Tables("NC_HLB").Columns(0)
            objFkFKHLBBL_BL(0) = _objDataSet.Tables("NC_BL").Columns(2)
            _objDataSet.Relations.Add("FK_HLBBL", objFkFKHLBBL_HLB, objFkFKHLBBL_BL)

            'Grid DataSources
            'UltraGrid2
            With UltraGrid2
                .Text = ""
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                ' Bound to NC_HLB, whose MATNR values also feed the MATNR drop-downs built below.
                .DataSource = _objDataSet.Tables("NC_HLB")
                If bolStart Then
                    Dim strGridConfigFile As String
                    strGridConfigFile = _strUserCfgDir & "\UG2.xml"
                    If (System.IO.File.Exists(strGridConfigFile)) Then
                        .DisplayLayout.LoadFromXml(strGridConfigFile, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    End If
                End If
            End With

            'UltraGrid3
            With UltraGrid3
                .Text = ""
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                .DataSource = _objDataSet.Tables("NC_UPDATE")
                ' Both columns use a 12-hour clock with an AM/PM designator, and the slash and
                ' colon are replaced by the current culture's separators; DataSave sets Datum and
                ' carries Update_Datum over.
                .DisplayLayout.Bands(0).Columns("Datum").Format = "dd/MM/yyyy hh:mm:ss tt"
                .DisplayLayout.Bands(0).Columns("Update_Datum").Format = "dd/MM/yyyy hh:mm:ss tt"
                If bolStart Then
                    Dim strGridConfigFile As String
                    strGridConfigFile = _strUserCfgDir & "\UG3.xml"
                    If (System.IO.File.Exists(strGridConfigFile)) Then
                        .DisplayLayout.LoadFromXml(strGridConfigFile, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    End If
                End If
            End With

            'UltraGrid4
            With UltraGrid4
                ' Grid 4 is bound to NC_KO. Through FK_KOPO its Bands(1) is the NC_PO child band,
                ' which is why the PO value lists below go to Bands(1).
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                .DataSource = _objDataSet.Tables("NC_KO")
                If bolStart Then
                    Dim strGridConfigFile As String
                    strGridConfigFile = _strUserCfgDir & "\UG4.xml"
                    If (System.IO.File.Exists(strGridConfigFile)) Then
                        .DisplayLayout.LoadFromXml(strGridConfigFile, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    End If
                End If
            End With

            'ValueLists filtern
            With UltraGrid1.DisplayLayout
                ' Clearing first is needed because DataLoad runs again on F5 and after saving, and
                ' the lists are added again under the same keys.
                .ValueLists.Clear()
                'MATNR - HLB
                .ValueLists.Add("MATNR")
                Dim objVLMATNR As Infragistics.Win.ValueListItemsCollection = .ValueLists("MATNR").ValueListItems
                ' Each MATNR of NC_HLB becomes an allowed entry, so a part row can carry only a
                ' MATNR present in that table; repeated MATNR values appear as separate entries.
                Dim objDataReaderHLBMATNR As DataTableReader = _objDataSet.Tables("NC_HLB").CreateDataReader
                Do While objDataReaderHLBMATNR.Read
                    objVLMATNR.Add(objDataReaderHLBMATNR("MATNR").ToString)
                Loop
                'MODELLART
                .ValueLists.Add("MODELLART")
                Dim objVList As Infragistics.Win.ValueListItemsCollection = .ValueLists("MODELLART").ValueListItems
                For i = 0 To _arrMODELLART.Length - 1
                    objVList.Add(_arrMODELLART(i))
                Next
                'ARBPL
                .ValueLists.Add("ARBPL")
                Dim objVLArbpl As Infragistics.Win.ValueListItemsCollection = .ValueLists("ARBPL").ValueListItems
                For i = 0 To _arrARBPL.Length - 1
                    objVLArbpl.Add(_arrARBPL(i))
                Next
                'Zuweisungen
                .Bands(0).Columns("MATNR").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(0).Columns("MATNR").ValueList = .ValueLists("MATNR")
                .Bands(0).Columns("MODELLART").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(0).Columns("MODELLART").ValueList = .ValueLists("MODELLART")
                .Bands(0).Columns("ARBPL").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(0).Columns("ARBPL").ValueList = .ValueLists("ARBPL")
            End With
            'ValueLists kopieren
            With UltraGrid4.DisplayLayout
                .ValueLists.Clear()
                'MATNR - HLB
                .ValueLists.Add("MATNR")
                Dim objVLMATNR As Infragistics.Win.ValueListItemsCollection = .ValueLists("MATNR").ValueListItems
                Dim objDataReaderHLBMATNR As DataTableReader = _objDataSet.Tables("NC_HLB").CreateDataReader
                Do While objDataReaderHLBMATNR.Read
                    objVLMATNR.Add(objDataReaderHLBMATNR("MATNR").ToString)
                Loop
                'MODELLART
                .ValueLists.Add("MODELLART")
                Dim objVLList As Infragistics.Win.ValueListItemsCollection = .ValueLists("MODELLART").ValueListItems
                For i = 0 To _arrMODELLART.Length - 1
                    objVLList.Add(_arrMODELLART(i))
                Next
                'ARBPL
                .ValueLists.Add("ARBPL")
                Dim objVLArbpl As Infragistics.Win.ValueListItemsCollection = .ValueLists("ARBPL").ValueListItems
                For i = 0 To _arrARBPL.Length - 1
                    objVLArbpl.Add(_arrARBPL(i))
                Next
                'ISTAT
                .ValueLists.Add("KO_ISTAT")
                Dim objVLKO_ISTATList As Infragistics.Win.ValueListItemsCollection = .ValueLists("KO_ISTAT").ValueListItems
                For i = 0 To _arrKO_ISTAT.Length - 1
                    objVLKO_ISTATList.Add(_arrKO_ISTAT(i))
                Next
                .ValueLists.Add("PO_ISTAT")
                Dim objVLPO_ISTATList As Infragistics.Win.ValueListItemsCollection = .ValueLists("PO_ISTAT").ValueListItems
                For i = 0 To _arrPO_ISTAT.Length - 1
                    objVLPO_ISTATList.Add(_arrPO_ISTAT(i))
                Next
                'NCSTAT
                .ValueLists.Add("KO_NCSTAT")
                Dim objVLKO_NCSTATList As Infragistics.Win.ValueListItemsCollection = .ValueLists("KO_NCSTAT").ValueListItems
                For i = 0 To _arrKO_NCSTAT.Length - 1
                    objVLKO_NCSTATList.Add(_arrKO_NCSTAT(i))
                Next
                .ValueLists.Add("PO_NCSTAT")
                Dim objVLPO_NCSTATList As Infragistics.Win.ValueListItemsCollection = .ValueLists("PO_NCSTAT").ValueListItems
                For i = 0 To _arrPO_NCSTAT.Length - 1
                    objVLPO_NCSTATList.Add(_arrPO_NCSTAT(i))
                Next
                'Zuweisungen
                .Bands(0).Columns("MATNR").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(0).Columns("MATNR").ValueList = .ValueLists("MATNR")
                .Bands(0).Columns("ISTAT").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(0).Columns("ISTAT").ValueList = .ValueLists("KO_ISTAT")
                .Bands(0).Columns("NCSTAT").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(0).Columns("NCSTAT").ValueList = .ValueLists("KO_NCSTAT")
                .Bands(1).Columns("MATNR").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(1).Columns("MATNR").ValueList = .ValueLists("MATNR")
                .Bands(1).Columns("MODELLART").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(1).Columns("MODELLART").ValueList = .ValueLists("MODELLART")
                .Bands(1).Columns("ARBPL").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(1).Columns("ARBPL").ValueList = .ValueLists("ARBPL")
                .Bands(1).Columns("ISTAT").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(1).Columns("ISTAT").ValueList = .ValueLists("PO_ISTAT")
                .Bands(1).Columns("NCSTAT").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .Bands(1).Columns("NCSTAT").ValueList = .ValueLists("PO_NCSTAT")
            End With
            'Daten updaten
            Me.UltraGrid1.Update()
            Me.UltraGrid2.Update()
            Me.UltraGrid3.Update()
            Me.UltraGrid4.Update()
            'Grid 4 expanden
            UltraGrid4.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExpandAllRows)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Writes all changes back. NC_UPDATE first gets a fresh row stamped with the current time,
    ''' then pending grid edits are committed into the tables, and each adapter gets
    ''' builder-generated commands before its Update.
    ''' </summary>
    Private Sub DataSave()
        Try
            'UpdateTable PRT und DAT
            Dim objTableUP As DataTable
            objTableUP = _objDataSet.Tables("NC_UPDATE")
            ' Zeile hinzufügen
            If objTableUP.Rows.Count = 0 Then
                Dim objRow As DataRow = objTableUP.NewRow()
                objRow("Datum") = Now()
                objTableUP.Rows.Add(objRow)
            Else
                Dim objRowNew As DataRow = objTableUP.NewRow()
                objRowNew("Datum") = Now()
                objRowNew("Update_Datum") = objTableUP.Rows(0)("Update_Datum")
                objTableUP.Rows(0).Delete()
                objTableUP.Rows.Add(objRowNew)
            End If
            'Datanupdate
            Me.UltraGrid1.UpdateData()
            Me.UltraGrid2.UpdateData()
            Me.UltraGrid3.UpdateData()
            Me.UltraGrid4.UpdateData()
            'HLB Updaten
            Dim objBHLB As New OracleClient.OracleCommandBuilder(_objDaHLB)
            _objDaHLB.InsertCommand = objBHLB.GetInsertCommand()
            _objDaHLB.DeleteCommand = objBHLB.GetDeleteCommand()
            _objDaHLB.UpdateCommand = objBHLB.GetUpdateCommand()
            ' Update sends the added, modified and deleted rows of NC_HLB and accepts their
            ' changes on success.
            _objDaHLB.Update(_objDataSet, "NC_HLB")
            'KO Updaten
            Dim objBKO As New OracleClient.OracleCommandBuilder(_objDaKO)
            _objDaKO.InsertCommand = objBKO.GetInsertCommand()
            _objDaKO.DeleteCommand = objBKO.GetDeleteCommand()
            _objDaKO.UpdateCommand = objBKO.GetUpdateCommand()
            _objDaKO.Update(_objDataSet, "NC_KO")
            'PO Updaten
            Dim objBPO As New OracleClient.OracleCommandBuilder(_objDaPO)
            _objDaPO.InsertCommand = objBPO.GetInsertCommand()
            _objDaPO.DeleteCommand = objBPO.GetDeleteCommand()
            _objDaPO.UpdateCommand = objBPO.GetUpdateCommand()
            _objDaPO.Update(_objDataSet, "NC_PO")
            'BL Updaten
            Dim objBBL As New OracleClient.OracleCommandBuilder(_objDaBL)
            _objDaBL.InsertCommand = objBBL.GetInsertCommand()
            _objDaBL.DeleteCommand = objBBL.GetDeleteCommand()
            _objDaBL.UpdateCommand = objBBL.GetUpdateCommand()
            _objDaBL.Update(_objDataSet, "NC_BL")
            ' AcceptChangesDuringFill affects only later Fill calls on this adapter, and True is
            ' also its default.
            _objDaUP.AcceptChangesDuringFill = True
            ' Update Updaten
            Dim objBUP As New OracleClient.OracleCommandBuilder(_objDaUP)
            _objDaUP.InsertCommand = objBUP.GetInsertCommand()
            _objDaUP.DeleteCommand = objBUP.GetDeleteCommand()
            _objDaUP.UpdateCommand = objBUP.GetUpdateCommand()
            _objDaUP.Update(_objDataSet, "NC_UPDATE")
            'Nachbehandlungsprogramm starten
            If System.IO.File.Exists(_strProcessAfterSaveData) Then
                ShellAndWait(_strProcessAfterSaveData)
                'Daten neu einlesen
                DataLoad(False)
            End If
            'Daten updaten
            Me.UltraGrid3.Update()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one order from UltraGrid1: one NC_KO header, plus one NC_PO position per selected
    ''' part row, or for the active row when nothing is selected.
    ''' </summary>
    Private Sub OrderAdd()
        Try
            'Daten übernehmen
            Me.UltraGrid1.UpdateData()
            Me.UltraGrid2.UpdateData()
            Me.UltraGrid3.UpdateData()
            Me.UltraGrid4.UpdateData()
            'Aktuellen AUFNR holen
            With Me.UltraGrid1
                'Anzahl Datensätze prüfen
                If .DisplayLayout.Rows.Count = 0 Then
                    'Wenn keine Datensätze mehr vorhanden sind
                    Exit Sub
                End If
                'AUFNR ermitteln
                Dim strAUFNR As String = Now.ToOADate.ToString.Replace(",", "").Replace(".", "")
                ' AUFNR is the OLE Automation value of the current time with both decimal
                ' separators removed, keeping the last 12 digits, so the result does not depend on
                ' the culture. Example: 40000.1234567891 becomes 400001234567891 (15 digits), and
                ' its last 12 digits give 001234567891.
                strAUFNR = strAUFNR.Substring(strAUFNR.Length - 12, 12)
                'MATNR aus Gridseletion ermitteln
                Dim strMATNR As String = ""
                'Wenn vor dem Button nichts selektiert wurde nimmt er das Activerow
                If .Selected.Rows.Count = 0 Then
                    ' With no selection the active row is used; if there is no active row either,
                    ' reading it throws and the catch ends the order before any row is added.
                    Dim objRow As Infragistics.Win.UltraWinGrid.UltraGridRow = .ActiveRow
                    strMATNR = objRow.GetCellValue("MATNR")
                Else
                    ' Only the first selected row supplies the header MATNR; the loop exits after
                    ' one pass.
                    For Each objRow As Infragistics.Win.UltraWinGrid.UltraGridRow In .Selected.Rows
                        strMATNR = objRow.GetCellValue("MATNR")
                        Exit For
                    Next
                End If
                'Neuen Auftragskopf anlegen
                Dim objTableKO As DataTable
                Dim objRowKO As DataRow
                objTableKO = _objDataSet.Tables("NC_KO")
                ' The header gets the current time in its dates, index 0 of the KO status arrays,
                ' MANDT from the config and random reference numbers. Example: Next(1, 10000)
                ' returning 42 gives KDAUF00042, Next(1, 1000) returning 42 gives KP0042, and
                ' FERTH pads the number to 13 digits, giving FERTH0000000000042.
                objRowKO = objTableKO.NewRow
                objRowKO("AUFNR") = strAUFNR
                objRowKO("GLTRS") = Now()
                objRowKO("MATNR") = strMATNR
                objRowKO("ISTAT") = _arrKO_ISTAT(0)
                objRowKO("ERSDA") = Now()
                objRowKO("NCSTAT") = _arrKO_NCSTAT(0)
                objRowKO("ERNAM") = "SAP"
                objRowKO("LAEDA") = Now()
                objRowKO("KDAUF") = "KDAUF" & _Random.Next(1, 10000).ToString.PadLeft(5, "0"c)
                objRowKO("KDPOS") = "KP" & _Random.Next(1, 1000).ToString.PadLeft(4, "0"c)
                objRowKO("MANDT") = _strSapMandt
                objRowKO("FERTH") = "FERTH" & _Random.Next(1, 1000).ToString.PadLeft(13, "0"c)
                ' The header is added before any position, so that FK_KOPO, created in DataLoad,
                ' can find the parent of each position row.
                objTableKO.Rows.Add(objRowKO)
                'Neue Auftragspositionen anlegen
                Dim intVORNR As Integer = 0
                Dim intRUECK As Integer = 0
                'Wenn vor dem Button nichts selektiert wurde nimmt er das Activerow
                If .Selected.Rows.Count = 0 Then
                    Dim objRow As Infragistics.Win.UltraWinGrid.UltraGridRow = .ActiveRow
                    intVORNR = intVORNR + 1
                    intRUECK = intRUECK + 1
                    'Neuen Auftragsposition
                    OrderPartAdd(strAUFNR, intVORNR, intRUECK, objRow)
                Else
                    'Wenn eine Selection durchgeführt wurde
                    For Each objRow As Infragistics.Win.UltraWinGrid.UltraGridRow In .Selected.Rows
                        intVORNR = intVORNR + 1
                        intRUECK = intRUECK + 1
                        'Neuen Auftragsposition
                        OrderPartAdd(strAUFNR, intVORNR, intRUECK, objRow)
                    Next
                End If
            End With
            'Daten updaten
            Me.UltraGrid4.Update()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one NC_PO row copied from a part row and copies its DXF file under the document name.
    ''' Errors are caught here, so OrderAdd goes on with the next part.
    ''' </summary>
    Private Sub OrderPartAdd(ByVal strAUFNR As String, ByVal intVORNR As Integer, ByVal intRUECK As Integer, ByVal objRow As Infragistics.Win.UltraWinGrid.UltraGridRow)
        Try
            Dim strDokSrc As String
            Dim strDokDst As String
            Dim strDIS As String = (objRow.GetCellValue("DIS")).ToString
            ' DOKNR joins DIS and IPT padded to three digits: DIS A1 with IPT 7 gives A1_007, and
            ' an IPT of 1234 stays 1234.
            Dim strDOKNR As String = strDIS & "_" & (objRow.GetCellValue("IPT")).ToString.PadLeft(3, "0"c)
            Dim objTablePo As DataTable
            Dim objRowPo As DataRow
            objTablePo = _objDataSet.Tables("NC_PO")
            objRowPo = objTablePo.NewRow
            objRowPo("AUFNR") = strAUFNR
            objRowPo("VORNR") = intVORNR
            objRowPo("DOKNR") = strDOKNR
            objRowPo("RUECK") = intRUECK
            objRowPo("MATNR") = (objRow.GetCellValue("MATNR")).ToString
            ' MENGE is random from 1 to 99. ISTMENGE and AUSSCHUSS start at zero, and the statuses
            ' start at index 0 of the PO arrays.
            objRowPo("MENGE") = _Random.Next(1, 100)
            objRowPo("MAKTX") = (objRow.GetCellValue("MAKTX")).ToString
            objRowPo("ZBEZ2") = (objRow.GetCellValue("ZBEZ2")).ToString
            objRowPo("SLTKZ") = (objRow.GetCellValue("SLTKZ")).ToString
            objRowPo("MODELLART") = (objRow.GetCellValue("MODELLART")).ToString
            ' RSNUM is copied as a value rather than as text, since the part table types it as
            ' Long.
            objRowPo("RSNUM") = objRow.GetCellValue("RSNUM")
            objRowPo("ISTAT") = _arrPO_ISTAT(0)
            objRowPo("NCSTAT") = _arrPO_NCSTAT(0)
            objRowPo("ISTMENGE") = 0
            objRowPo("AUSSCHUSS") = 0
            objRowPo("ARBPL") = (objRow.GetCellValue("ARBPL")).ToString
            ' A row that breaks the NC_PO key or FK_KOPO throws here, and then no DXF is copied.
            objTablePo.Rows.Add(objRowPo)
            'dxf verschieben
            strDokSrc = _strDirPrtDxf & "\" & strDIS & ".dxf"
            strDokDst = _strDirDxf & "\" & strDOKNR & ".dxf"
            If System.IO.File.Exists(strDokSrc) Then
                System.IO.File.Copy(strDokSrc, strDokDst, True)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Derives ISTAT from NCSTAT for each non-deleted order position and header, changing only the
    ''' in-memory rows; DataSave must follow to write the result.
    ''' </summary>
    Private Sub DataStatus()
        Try
            'Daten übernehmen
            Me.UltraGrid1.UpdateData()
            Me.UltraGrid2.UpdateData()
            Me.UltraGrid3.UpdateData()
            Me.UltraGrid4.UpdateData()
            'PO
            For Each objRowPO As DataRow In _objDataSet.Tables("NC_PO").Rows
                If objRowPO.RowState <> DataRowState.Deleted Then
                    Dim strISTAT As String = objRowPO("ISTAT").ToString
                    Dim strNCSTAT As String = objRowPO("NCSTAT").ToString
                    If strISTAT <> _arrPO_ISTAT(0) And strNCSTAT = _arrPO_NCSTAT(0) Then
                        'ISTAT = "" NCSTAT = FREI
                        objRowPO("ISTAT") = _arrPO_ISTAT(0)
                    ElseIf strISTAT <> _arrPO_ISTAT(0) And strNCSTAT = _arrPO_NCSTAT(1) Then
                        'ISTAT = "" NCSTAT = EIGP
                        objRowPO("ISTAT") = _arrPO_ISTAT(0)
                    ElseIf strISTAT <> _arrPO_ISTAT(1) And strNCSTAT = _arrPO_NCSTAT(2) Then
                        'ISTAT = TRÜC NCSTAT = TRÜC
                        objRowPO("ISTAT") = _arrPO_ISTAT(1)
                    ElseIf strISTAT <> _arrPO_ISTAT(2) And strNCSTAT = _arrPO_NCSTAT(3) Then
                        'ISTAT = RÜCK NCSTAT = RÜCK
                        objRowPO("ISTAT") = _arrPO_ISTAT(2)
                    ElseIf strNCSTAT = _arrPO_NCSTAT(4) Then
                        'NCSTAT = SPER
                    End If
                End If
            Next
            'KO
            For Each objRowKO As DataRow In _objDataSet.Tables("NC_KO").Select()
                If objRowKO.RowState <> DataRowState.Deleted Then
                    Dim strISTAT As String = objRowKO("ISTAT").ToString
                    Dim strNCSTAT As String = objRowKO("NCSTAT").ToString
                    ' ISTAT LÖKZ together with NCSTAT LÖKZ deletes the header, and any other LÖKZ
                    ' or SPER header stays unchanged. The delete cascades to its NC_PO rows
                    ' through FK_KOPO, whose foreign key constraint uses the default cascade rule,
                    ' and on to NC_BL through FK_POBL. The database rows go on the next DataSave.
                    If strISTAT = _arrKO_ISTAT(4) Then
                        '_arrKO_ISTAT(4) = LÖKZ
                        If strISTAT = strNCSTAT And strISTAT = _arrKO_ISTAT(4) Then
                            ' Deleted Row
                            objRowKO.Delete()
                        End If
                    ElseIf strISTAT = _arrKO_ISTAT(1) Then
                        'Nothing
                    Else
                        ' andere Status
                        If strISTAT = strNCSTAT And strISTAT = _arrKO_ISTAT(2) Then
                            'ISTAT = RÜCK
                            objRowKO("ISTAT") = _arrKO_ISTAT(3)
                        ElseIf strISTAT = _arrKO_ISTAT(3) Then
                            'ISTAT = TABG
                            objRowKO("ISTAT") = _arrKO_ISTAT(4)
                        Else
                            ' Otherwise RÜCK with NCSTAT RÜCK moves to TABG, TABG moves to LÖKZ,
                            ' and ISTAT follows NCSTAT (FREI, EIGP and TRÜC give FREI; RÜCK, SPER
                            ' and LÖKZ keep their name). Example: NCSTAT RÜCK with ISTAT FREI
                            ' becomes RÜCK, then TABG, then LÖKZ over three runs, and stays there
                            ' unless NCSTAT is also LÖKZ.
                            If strNCSTAT = _arrKO_NCSTAT(0) Then
                                'NCSTAT = FREI
                                objRowKO("ISTAT") = _arrKO_ISTAT(0)
                            ElseIf strNCSTAT = _arrKO_NCSTAT(1) Then
                                'NCSTAT = EIGP
                                objRowKO("ISTAT") = _arrKO_ISTAT(0)
                            ElseIf strNCSTAT = _arrKO_NCSTAT(2) Then
                                'NCSTAT = TRÜC
                                objRowKO("ISTAT") = _arrKO_ISTAT(0)
                            ElseIf strNCSTAT = _arrKO_NCSTAT(3) Then
                                'NCSTAT = RÜCK
                                objRowKO("ISTAT") = _arrKO_ISTAT(2)
                            ElseIf strNCSTAT = _arrKO_NCSTAT(4) Then
                                'NCSTAT = SPER
                                objRowKO("ISTAT") = _arrKO_ISTAT(1)
                            ElseIf strNCSTAT = _arrKO_NCSTAT(5) Then
                                'NCSTAT = LÖKZ
                                objRowKO("ISTAT") = _arrKO_ISTAT(4)
                            End If
                        End If
                    End If
                End If
            Next
            'Daten updaten
            Me.UltraGrid4.Update()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a part row for each DXF file in _strDirPrtDxf whose name is not yet a DIS, filling the
    ''' other columns with fixed values and data from a randomly chosen NC_HLB row.
    ''' </summary>
    Private Sub DxfLoad()
        Try
            'Daten übernehmen
            Me.UltraGrid1.UpdateData()
            'verhindern von doppelten Dokumenten einer id
            Dim objDIS As New Hashtable(System.StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In UltraGrid1.DataSource.Rows
                ' Deleted rows are skipped because their current values can no longer be read; the
                ' DIS key of the table keeps the remaining values unique, so Add never meets a
                ' duplicate.
                If row.RowState <> DataRowState.Deleted Then
                    'dis
                    objDIS.Add(row("DIS"), row("DIS"))
                End If
            Next
            'Zufälligen Row auswählen
            Dim intRowCount As Integer = _objDataSet.Tables("NC_HLB").Rows.Count - 1
            ' File names are compared without extension and without regard to case, so a.dxf is
            ' skipped when DIS A exists.
            For Each objFile As String In System.IO.Directory.GetFiles(_strDirPrtDxf, "*.dxf")
                'Prüfung ob DIS bereits existiert
                If Not objDIS.ContainsKey(System.IO.Path.GetFileNameWithoutExtension(objFile)) Then
                    Dim objDataRowNew As DataRow = UltraGrid1.DataSource.NewRow()
                    objDataRowNew("DIS") = System.IO.Path.GetFileNameWithoutExtension(objFile)
                    objDataRowNew("IPT") = 1
                    ' intRowCount is the last row index, so Next(0, intRowCount + 1) picks an
                    ' index from 0 to Count - 1; with three NC_HLB rows it yields 0, 1 or 2. With
                    ' an empty NC_HLB it yields 0, Rows(0) throws, and the catch ends the loop
                    ' while keeping the rows added so far.
                    Dim intRandomRow As Integer = _Random.Next(0, intRowCount + 1)
                    Dim objDataRowDummy As DataRow = _objDataSet.Tables("NC_HLB").Rows(intRandomRow)
                    ' MATNR, WRKST and GROES of that NC_HLB row fill MATNR, MAKTX and ZBEZ2;
                    ' because MATNR comes from NC_HLB, it matches the MATNR drop-down built in
                    ' DataLoad.
                    objDataRowNew("MATNR") = objDataRowDummy("MATNR").ToString
                    objDataRowNew("MAKTX") = objDataRowDummy("WRKST").ToString
                    objDataRowNew("ZBEZ2") = objDataRowDummy("GROES").ToString
                    ' The remaining columns get fixed values: SLTKZ T, the first MODELLART and
                    ' ARBPL entries, and a random RSNUM from 1 to 99.
                    objDataRowNew("SLTKZ") = "T"
                    objDataRowNew("MODELLART") = _arrMODELLART(0)
                    objDataRowNew("RSNUM") = _Random.Next(1, 100)
                    objDataRowNew("ARBPL") = _arrARBPL(0)
                    UltraGrid1.DataSource.Rows.Add(objDataRowNew)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    Private Function ReadXmlCfgToHashTable() As Hashtable
        Try
            ' The file name is the assembly name followed by _config.xml, in the application
            ' directory, and it is read into a case-insensitive table that maps element name to
            ' text.
            Dim strAnwendungsConfig As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & "_config.xml"
            Dim objHashTable As Hashtable = New Hashtable(System.StringComparer.OrdinalIgnoreCase)
            Dim objReader As New System.Xml.XmlTextReader(strAnwendungsConfig)
            ' Without a resolver, external DTDs and entities referenced by the file are not
            ' fetched.
            objReader.XmlResolver = Nothing
            Dim strKey As String = ""
            Dim strValue As String = ""
            ' Flat reading: at each end tag the latest element name is paired with the latest
            ' text, and the first value of a key wins. Example: a root cfg holding CnnStr with
            ' text x and then DirDxf with text y adds CnnStr = x and DirDxf = y; at the root's end
            ' tag the key is still DirDxf, which is already present, so the root itself is not
            ' added.
            Do While objReader.Read
                Select Case objReader.NodeType
                    Case Xml.XmlNodeType.Element
                        strKey = objReader.Name
                    Case Xml.XmlNodeType.Text
                        strValue = objReader.Value
                    Case Xml.XmlNodeType.EndElement
                        'hinzufügen elemente eines datensatzes
                        If Not objHashTable.ContainsKey(strKey) Then
                            objHashTable.Add(strKey, strValue)
                        End If
                End Select
            Loop
            objReader.Close()
            Return objHashTable
        Catch ex As Exception
            ' Errors pass on to Form1_Load, whose catch reports them.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Starts the given program in a normal window and blocks the UI thread until it exits; a start
    ''' failure is reported in a message box, and DataSave still reloads the data afterwards.
    ''' </summary>
    Private Sub ShellAndWait(ByVal strProcessPath As String)
        Try
            Dim objProcess As New Process()
            objProcess.StartInfo.FileName = strProcessPath
            objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            objProcess.Start()
            objProcess.WaitForExit()
            objProcess.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical + MsgBoxStyle.ApplicationModal, MethodBase.GetCurrentMethod().DeclaringType.FullName & " / " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " / " & MethodBase.GetCurrentMethod.DeclaringType.Assembly.Location)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path of the user.config file that My.Settings uses for this user; Form1_Load
    ''' creates its directory when it is missing.
    ''' </summary>
    Private Function GetUserCfgFile() As String
        Dim config As System.Configuration.Configuration

        ' Get a Configuration that includes settings from the
        ' Machine.config, YourApp.config, and User.config files.
        config = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)

        ' Return the file path for the user-scoped settings.
        Return config.FilePath
    End Function

    Private Function GetUserCfgDir() As String
        Dim config As System.Configuration.Configuration
        Dim strFileName As String

        ' Get a Configuration that includes settings from the
        ' Machine.config, YourApp.config, and User.config files.
        config = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)

        ' Display the file path of the local settings.
        strFileName = config.FilePath
        ' The layout files are kept in this directory beside user.config, so Ctrl+Alt+F4 removes
        ' both together.
        Return System.IO.Path.GetDirectoryName(strFileName)
    End Function

End Class
