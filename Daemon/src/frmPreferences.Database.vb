' Handles the database part of the preferences form. It rebuilds the ODBC connection fields
' whenever a database engine is picked, lets the user browse for import utilities, and backs up or
' restores the task database. Backup and restore follow the same steps: ask for confirmation, turn
' off the main window's refresh timer, and stop the engine service through the service helper
' unless the "-debug" argument is set. Each then runs the same logic for either VistaDB or ODBC
' over every table in sTableNames. Commands are declared As Object so both providers can share
' late-bound calls, which needs Option Strict Off.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports System.Xml
Imports System.Windows
Imports System.IO
Imports Microsoft.Win32

Partial Friend Class frmPreferences
    Inherits System.Windows.Forms.Form

    ' ODBC driver and data source for tasks and searches db
    Private Sub cboOdbcDbEngine_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOdbcDbEngine.SelectedIndexChanged

        ' Read the driver list first so the driver box can be cleared and refilled from it; an
        ' empty array skips the matching and falls through to the placeholder entry below.
        Dim odbcDrivers() As String = OdbcDriverNames()

        cboOdbcDriver.Items.Clear()

        If odbcDrivers.Length > 0 Then 'look for ODBC drivers for this database engine
            Dim sDbEngine As String = ""
            ' The engine box index picks a search fragment, so the order of items in
            ' cboOdbcDbEngine must match these cases.
            Select Case cboOdbcDbEngine.SelectedIndex
                Case 0
                    sDbEngine = "Microsoft Access Driver"
                Case 1
                    sDbEngine = "SQL Server"
                Case 2
                    sDbEngine = "MySQL ODBC"
                Case 3
                    sDbEngine = "Oracle"
                Case 4
                    sDbEngine = "PostgreSQL"
                Case 5
                    sDbEngine = "VistaDB foobar xyzzy" 'avoids situation where VistaDB finds connection file left in IDE (typically something.vdb5 in C:\ODBC connections directory)
            End Select

            Dim odbcDriverKeyValue As String
            For Each odbcDriverKeyValue In odbcDrivers
                ' Matching is a case-insensitive substring test, so engine index 4 ("PostgreSQL")
                ' accepts both "PostgreSQL Unicode" and "PostgreSQL ANSI" if odbcinst.ini lists
                ' them.
                If (odbcDriverKeyValue.ToLower().Contains(sDbEngine.ToLower())) Then
                    cboOdbcDriver.Items.Add(odbcDriverKeyValue)
                End If
            Next
        End If

        ToolTip1.SetToolTip(cboOdbcDriver, "Choose ODBC driver")

        ' The box is never left empty: with no match, a single placeholder line is added, and its
        ' text and tooltip depend on whether the engine needs a driver at all.
        If cboOdbcDriver.Items.Count = 0 Then
            Select Case cboOdbcDbEngine.SelectedIndex
                Case 5
                    cboOdbcDriver.Items.Add("--- No driver required ---")
                    ToolTip1.SetToolTip(cboOdbcDriver, "No ODBC driver required for embedded VistaDB")
                Case Else
                    cboOdbcDriver.Items.Add("--- No drivers found ---")
                    ToolTip1.SetToolTip(cboOdbcDriver, "Either install an ODBC driver or choose a different database engine")
            End Select
        End If

        ' Safe because the box now holds at least one entry, either a matched driver or the
        ' placeholder.
        cboOdbcDriver.SelectedIndex = 0


        ' Every field is first reset to the Access layout. The Select below then only changes what
        ' differs for the chosen engine, so stale values from an earlier choice never survive. The
        ' Left and Right labels frame each text box as a connection-string fragment such as
        ' "Uid=...;".
        lblOdbcUserLeft.Visible = True
        lblOdbcUserLeft.Text = "Uid="
        txtOdbcUser.Visible = True
        txtOdbcUser.Text = ""
        ToolTip1.SetToolTip(txtOdbcUser, "User name: leave blank if not required")
        lblOdbcUserRight.Visible = True
        lblOdbcUserRight.Text = ";"

        lblOdbcPasswordLeft.Visible = True
        lblOdbcPasswordLeft.Text = "Pwd="
        txtOdbcPassword.Visible = True
        txtOdbcPassword.Text = ""
        ToolTip1.SetToolTip(txtOdbcPassword, "Password: leave blank if not required")
        lblOdbcPasswordRight.Visible = True
        lblOdbcPasswordRight.Text = ";"

        lblOdbcDatabaseLeft.Visible = True
        lblOdbcDatabaseLeft.Text = "Dbq="
        ' Default Access file in the application data folder; the engines below clear it or
        ' replace it.
        txtOdbcDatabase.Text = System.IO.Path.Combine(modGlobal.myAppDataPath, "TaskDB.mdb")
        ToolTip1.SetToolTip(txtOdbcDatabase, "Full path to Microsoft Access database file")
        lblOdbcDatabaseRight.Visible = True
        lblOdbcDatabaseRight.Text = ";"

        ' Server and port are hidden by default because a file-based Access database has neither.
        lblOdbcServerLeft.Visible = False
        txtOdbcServer.Visible = False
        txtOdbcServer.Text = ""
        lblOdbcServerRight.Visible = False
        lblOdbcServerRight.Text = ";"

        lblOdbcPortLeft.Visible = False
        txtOdbcPort.Visible = False
        txtOdbcPort.Text = ""
        lblOdbcPortRight.Visible = False
        lblOdbcPortRight.Text = ";"

        lblOdbcAdditional.Visible = True
        lblOdbcAdditional.Text = "Additional arguments"
        txtOdbcAdditional.Visible = True
        txtOdbcAdditional.Text = ""
        ToolTip1.SetToolTip(txtOdbcAdditional, "Enter any additional arguments for connection string as Label1=Value1; Label2=Value2;")

        ' Case 0 is empty on purpose, since the defaults above already describe Access.
        Select Case cboOdbcDbEngine.SelectedIndex

            Case 0 'MS Access

            Case 2 'mySQL

                ' MySQL uses different key names for user, password and database, and it also
                ' needs server and port.
                lblOdbcUserLeft.Text = "User="
                lblOdbcPasswordLeft.Text = "Password="
                lblOdbcDatabaseLeft.Text = "Database="
                txtOdbcDatabase.Text = ""
                ToolTip1.SetToolTip(txtOdbcDatabase, "Name of mySQL database")
                lblOdbcServerLeft.Visible = True
                lblOdbcServerLeft.Text = "Server="
                txtOdbcServer.Visible = True
                txtOdbcServer.Text = "localhost"
                ToolTip1.SetToolTip(txtOdbcServer, "Host name of mySQL server")
                lblOdbcServerRight.Visible = True
                lblOdbcPortLeft.Visible = True
                lblOdbcPortLeft.Text = "Port="
                txtOdbcPort.Visible = True
                txtOdbcPort.Text = "3306"
                ToolTip1.SetToolTip(txtOdbcPort, "Default port for mySQL is 3306")
                lblOdbcPortRight.Visible = True
                ' Only MySQL gets a prefilled additional argument; every other engine starts with
                ' this box empty.
                txtOdbcAdditional.Text = "Option=3;"

            Case 3 'Oracle

                ' Oracle keeps the Access key names but clears the file path, because here the
                ' field holds a service name.
                txtOdbcDatabase.Text = ""
                ToolTip1.SetToolTip(txtOdbcDatabase, "Oracle TNS service name")

            Case 4 'postgresql

                lblOdbcDatabaseLeft.Text = "Database="
                txtOdbcDatabase.Text = ""
                ToolTip1.SetToolTip(txtOdbcDatabase, "Name of PostgreSQL database (case sensitive)")
                lblOdbcServerLeft.Visible = True
                lblOdbcServerLeft.Text = "Server="
                txtOdbcServer.Visible = True
                txtOdbcServer.Text = "localhost"
                ToolTip1.SetToolTip(txtOdbcServer, "Host name of PostgreSQL server")
                lblOdbcServerRight.Visible = True
                lblOdbcPortLeft.Visible = True
                lblOdbcPortLeft.Text = "Port="
                ' Unlike MySQL, PostgreSQL gets no additional arguments; the port default is shown
                ' in the tooltip.
                txtOdbcPort.Text = "5432"
                txtOdbcPort.Visible = True
                ToolTip1.SetToolTip(txtOdbcPort, "Default port for PostgreSQL is 5432")
                lblOdbcPortRight.Visible = True

            Case 1 'SQL Server

                lblOdbcDatabaseLeft.Text = "Database="
                txtOdbcDatabase.Text = ""
                ToolTip1.SetToolTip(txtOdbcDatabase, "Name of SQL Server database")
                lblOdbcServerLeft.Visible = True
                lblOdbcServerLeft.Text = "Server="
                txtOdbcServer.Visible = True
                ' Prefills the local computer name plus the Express instance, e.g. computer "LAB1"
                ' gives "LAB1\SQLEXPRESS"; no port field is shown for SQL Server.
                txtOdbcServer.Text = String.Format("{0}\SQLEXPRESS", modGlobal.myComputerName)
                ToolTip1.SetToolTip(txtOdbcServer, "Host name of SQL Server computer. For Express edition, add \SQLEXPRESS")
                lblOdbcServerRight.Visible = True

            Case 5 'VistaDB

                ' VistaDB is embedded, so user, password, server, port and the additional
                ' arguments are all hidden and only a file path remains.
                lblOdbcUserLeft.Visible = False
                txtOdbcUser.Visible = False
                lblOdbcUserRight.Visible = False

                lblOdbcPasswordLeft.Visible = False
                txtOdbcPassword.Visible = False
                lblOdbcPasswordRight.Visible = False

                lblOdbcDatabaseLeft.Text = "Path="
                ' The default file sits beside the Access default but uses the VistaDB extension.
                txtOdbcDatabase.Text = System.IO.Path.Combine(modGlobal.myAppDataPath, "TaskDB.vdb5")
                ToolTip1.SetToolTip(txtOdbcDatabase, "Full path to VistaDB file")

                lblOdbcServerLeft.Visible = False
                txtOdbcServer.Visible = False
                lblOdbcServerRight.Visible = False

                lblOdbcPortLeft.Visible = False
                txtOdbcPort.Visible = False
                lblOdbcPortRight.Visible = False

                lblOdbcAdditional.Visible = False
                txtOdbcAdditional.Visible = False

        End Select

    End Sub

    ' The installed ODBC drivers: the sections of unixODBC's odbcinst.ini (in $ODBCSYSINI, or /etc)
    Private Shared Function OdbcDriverNames() As String()
        ' If() returns the environment value when the variable is set and falls back to "/etc"
        ' otherwise.
        Dim sFile As String = Path.Combine(If(Environment.GetEnvironmentVariable("ODBCSYSINI"), "/etc"), "odbcinst.ini")
        ' A missing file gives an empty array, which the caller treats as "no drivers found".
        If Not File.Exists(sFile) Then Return New String() {}
        ' Each section header becomes a driver name, e.g. "[PostgreSQL Unicode]" gives "PostgreSQL
        ' Unicode". Only lines whose very first character is "[" count, because the test runs
        ' before Trim.
        Return File.ReadAllLines(sFile).Where(Function(s) s.StartsWith("[")).Select(Function(s) s.Trim().Trim("["c, "]"c)).ToArray()
    End Function

    ''' <summary>
    ''' Picks an executable for one element of the cmdDataImport button array. The element's index
    ''' selects matching entries in the parallel arrays strDataImportDescription,
    ''' strDataImportDefault_exe_dir, strDataImportExe_name and txtDataImport.
    ''' </summary>
    Private Sub cmdDataImport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' this just throws up a file dialog box
        Dim Index As Integer
        Dim iSelectedTab As Integer
        ' The loop looks for the array element that raised the event, but it ends the handler as
        ' soon as it meets an empty slot.
        For Index = 0 To UBound(cmdDataImport)
            If IsNothing(cmdDataImport(Index)) Then Exit Sub 'this is a kluge, need better error-trapping
            If eventSender Is cmdDataImport(Index) Then

                frmMain.dlgFileOpen.Title = "Browse to " & strDataImportDescription(Index)
                frmMain.dlgFileOpen.Filter = "(*.exe)|*.exe"
                frmMain.dlgFileOpen.FileName = ""
                frmMain.dlgFileOpen.CheckFileExists = True
                frmMain.dlgFileOpen.CheckPathExists = True
                ' The initial folder is set only when this utility has a default folder; otherwise
                ' the dialog keeps whatever folder it last used.
                If Not IsNothing(strDataImportDefault_exe_dir(Index)) Then
                    frmMain.dlgFileOpen.InitialDirectory = strDataImportDefault_exe_dir(Index)
                End If

                'for some reason, cancelling the image dialog causes the form to switch to Admin Tasks tab
                iSelectedTab = frmMain.tabMain.SelectedIndex
                ' The tab control is disabled while the modal dialog is open, and the saved index
                ' is put back afterwards.
                frmMain.tabMain.Enabled = False
                If frmMain.dlgFileOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' With no required file name, any existing .exe is accepted.
                    If IsNothing(strDataImportExe_name(Index)) Then
                        txtDataImport(Index).Text = frmMain.dlgFileOpen.FileName
                    Else
                        ' Only the file name part is compared, without case, so a required
                        ' "tool.exe" accepts "C:\bin\TOOL.EXE"; a different name leaves the text
                        ' box unchanged.
                        If System.IO.Path.GetFileName(frmMain.dlgFileOpen.FileName).ToLower = strDataImportExe_name(Index).ToLower Then
                            txtDataImport(Index).Text = frmMain.dlgFileOpen.FileName
                        Else
                            MsgBox("Filename for this utility must be " & strDataImportExe_name(Index), , "Mascot Daemon")
                        End If
                    End If
                Else 'cancel
                End If
                ' Pending window messages are processed before the tab index is restored, so a tab
                ' change queued by the dialog cannot override it.
                System.Windows.Forms.Application.DoEvents()
                frmMain.tabMain.SelectedIndex = iSelectedTab
                frmMain.tabMain.Enabled = True
            End If
        Next Index

    End Sub

    ''' <summary>
    ''' Backup and Restore appear only on the tab at index 2, and only once the form has finished
    ''' starting up. Hiding them is enough on other tabs, so they are re-enabled each time they are
    ''' shown.
    ''' </summary>
    Private Sub tabPreferences_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabPreferences.SelectedIndexChanged

        'make sure backup/restore button is visible only when needed
        If (tabPreferences.SelectedIndex = 2) And (Not StillStartingUp) Then
            cmdBackup.Visible = True
            cmdBackup.Enabled = True
            cmdRestore.Visible = True
            cmdRestore.Enabled = True
        Else
            cmdBackup.Visible = False
            cmdRestore.Visible = False
        End If

    End Sub

    Private Sub cmdBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBackup.Click

        ' Any choice other than Cancel, which here can only be OK, goes ahead.
        Dim iAnswer As DialogResult = MessageBox.Show("Backing up the task database will cause the Mascot Daemon engine to be stopped and re-started. You might wish to cancel if any task is currently processing a data file.", "Mascot Daemon", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)

        If iAnswer = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' The caller's cursor is saved so the Finally block can restore it on both success and
        ' failure.
        Dim OldCursor As System.Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' ok, let's do it
        Dim sFileName As String = System.IO.Path.Combine(modGlobal.myAppDataPath, Now.ToString("yyyyMMddHHmmss") + "_TaskDB_Export.xml")

        ' The refresh timer is stopped so the main window does not query the database while the
        ' service is down; Finally turns it back on.
        frmMain.tmrRefresh.Enabled = False
        ' The service is stopped only outside "-debug" mode and only when BlipService(True)
        ' returns True. The five-second sleep gives it time to release the database before the
        ' tables are read.
        Using o As New MascotLib.MascotServiceHelper
            ' --- temporarily shut down Mascot Daemon engine
            If Not modGlobal.IsCmdArgSet(CmdArgs, "-debug") AndAlso o.BlipService(True) Then
                o.StopMascotDaemonService(True)
                System.Threading.Thread.Sleep(5000)
            End If
        End Using

        ' Each table is read with "select *" into its own DataTable, named after the table and
        ' added to one DataSet. The DataSet name becomes the XML root element that restore later
        ' checks for.
        Try
            Dim tables As DataSet = New DataSet("TaskDbDataSet")

            If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.VistaDB Then 'VistaDB has a different syntax for connecting to and backing up the database
                ' No explicit Open is needed: a data adapter's Fill opens a closed connection
                ' itself and closes it again afterwards.
                Using myConnection As VistaDB.Provider.VistaDBConnection = New VistaDB.Provider.VistaDBConnection(strADOConnect)
                    Dim myCommand As Object = New VistaDB.Provider.VistaDBCommand()
                    myCommand.Connection = myConnection
                    myCommand.CommandType = CommandType.Text
                    Dim sTable As String
                    For Each sTable In sTableNames
                        Using table As DataTable = New DataTable()
                            myCommand.CommandText = "select * from " + sTable
                            Dim adapter As Object = New VistaDB.Provider.VistaDBDataAdapter(myCommand)
                            adapter.Fill(table)
                            table.TableName = sTable
                            tables.Tables.Add(table)
                        End Using
                    Next
                    ' WriteSchema stores the table schema in the same file as the rows, so one
                    ' file holds both.
                    tables.WriteXml(sFileName, XmlWriteMode.WriteSchema)
                End Using
            Else
                ' The ODBC branch does exactly the same as the VistaDB branch, just with ODBC
                ' classes.
                Using myConnection As OdbcConnection = New OdbcConnection(strADOConnect)
                    Dim myCommand As Object = New OdbcCommand()
                    myCommand.Connection = myConnection
                    myCommand.CommandType = CommandType.Text
                    Dim sTable As String
                    For Each sTable In sTableNames
                        Using table As DataTable = New DataTable()
                            myCommand.CommandText = "select * from " + sTable
                            Dim adapter As Object = New OdbcDataAdapter(myCommand)
                            adapter.Fill(table)
                            table.TableName = sTable
                            tables.Tables.Add(table)
                        End Using
                    Next
                    tables.WriteXml(sFileName, XmlWriteMode.WriteSchema)
                End Using
            End If
        Catch ex As Exception
            ' Exit Sub still runs the Finally block, so the service is restarted and the cursor
            ' restored, but the success message is skipped.
            MsgBox("Backup failed: " & ex.Message, , "Mascot Daemon")
            Exit Sub
        Finally
            ' --- restart Mascot Daemon engine
            If Not modGlobal.IsCmdArgSet(CmdArgs, "-debug") Then
                Using o As New MascotLib.MascotServiceHelper
                    If Not o.StartMascotDaemonService(True) Then
                        MsgBox("Mascot Daemon engine failed to start.", , "Mascot Daemon")
                    Else
                        System.Threading.Thread.Sleep(5000)
                    End If
                End Using
            End If
            frmMain.tmrRefresh.Enabled = True
            Me.Cursor = OldCursor
        End Try

        ' Reached only when every table was read and written; the message shows the full path.
        MsgBox("Task database successfully backed up to " & sFileName, , "Mascot Daemon")

    End Sub

    ''' <summary>
    ''' Restore order matters: check the file, stop the service, drop the tables, re-create empty
    ''' ones, then fill them. Unlike backup, restore never restarts the service; the GUI closes and
    ''' must be started again.
    ''' </summary>
    Private Sub cmdRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestore.Click

        Dim iAnswer As DialogResult = MessageBox.Show("Restoring the task database will cause the Mascot Daemon engine to be stopped. You might wish to cancel if any task is currently processing a data file.", "Mascot Daemon", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
        If iAnswer = Windows.Forms.DialogResult.Cancel Then Exit Sub

        ' An empty name means the user cancelled the file choice, so nothing happens.
        Dim sFileName As String = SelectBackupFile()
        If sFileName = "" Then Exit Sub

        ' A path that does not exist is ignored without a message.
        If System.IO.File.Exists(sFileName) Then
            'quick check to see that file has appropriate schema
            Using DataReader As New StreamReader(sFileName)
                Dim sFileLine1 As String = DataReader.ReadLine 'should be "<?xml version="1.0" standalone="yes"?>
                Dim sFileLine2 As String = DataReader.ReadLine 'should be "<TaskDbDataSet>"

                Dim bCorrectSchema As Boolean = True

                ' Only the first two lines are checked against what DataSet.WriteXml writes for a
                ' backup made by cmdBackup_Click. A file that passes can still fail later inside
                ' PopulateTables.
                If sFileLine1 Is Nothing OrElse Not sFileLine1.Contains("<?xml version=""1.0"" standalone=""yes""?>") Then bCorrectSchema = False
                If sFileLine2 Is Nothing OrElse Not sFileLine2.Contains("<TaskDbDataSet>") Then bCorrectSchema = False

                If Not bCorrectSchema Then
                    MsgBox("Selected file is not a valid backup of the task database", , "Mascot Daemon")
                    Exit Sub
                End If
            End Using
        Else
            Exit Sub
        End If

        ' A second confirmation is needed because everything after this point deletes existing
        ' data.
        iAnswer = MessageBox.Show("If you proceed, all the contents of the task database will be over-written by the information in " & sFileName & ". Choose cancel if you are unsure whether to continue.", "Mascot Daemon", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
        If iAnswer = Windows.Forms.DialogResult.Cancel Then Exit Sub

        Dim OldCursor As System.Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' --- temporarily shut down Mascot Daemon engine
        frmMain.tmrRefresh.Enabled = False
        ' Same stop sequence as backup, so the service has let go of the database before tables
        ' are dropped.
        Using o As New MascotLib.MascotServiceHelper
            If Not modGlobal.IsCmdArgSet(CmdArgs, "-debug") AndAlso o.BlipService(True) Then
                o.StopMascotDaemonService(True)
                System.Threading.Thread.Sleep(5000)
            End If
        End Using

        ' OK, finally start dropping and restoring
        ' first empty the existing DB

        If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.VistaDB Then 'VistaDB has different syntax for connecting to database
            ' Each drop has its own Try, so a table that is missing or cannot be dropped is
            ' skipped and the loop goes on with the rest.
            Using myConnection As VistaDB.Provider.VistaDBConnection = New VistaDB.Provider.VistaDBConnection(strADOConnect)
                myConnection.Open()
                Dim sTable As String
                For Each sTable In sTableNames
                    Try
                        Dim myCommand As Object = New VistaDB.Provider.VistaDBCommand()
                        myCommand.Connection = myConnection
                        myCommand.CommandType = CommandType.Text
                        modGlobal.SimpleSQLExecute(myCommand, "DROP TABLE " & sTable)
                    Catch ex As Exception
                    End Try
                Next
            End Using
        Else
            Using myConnection As OdbcConnection = New OdbcConnection(strADOConnect)
                myConnection.Open()
                Dim sTable As String
                For Each sTable In sTableNames
                    Try
                        Dim myCommand As Object = New OdbcCommand()
                        myCommand.Connection = myConnection
                        myCommand.CommandType = CommandType.Text
                        ' Oracle tables also have a public synonym that must be dropped with the
                        ' table, or re-creating them could clash.
                        modGlobal.SimpleSQLExecute(myCommand, "DROP TABLE " & sTable)
                        If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.Oracle Then
                            modGlobal.SimpleSQLExecute(myCommand, "DROP PUBLIC SYNONYM " & sTable)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End Using
        End If

        ' Set when the table schemas cannot be rebuilt; the form then closes instead of trying to
        ' fill tables that may not exist.
        Dim bFoundError As Boolean = False
        ' now re-create new empty tables for restoration
        ' this uses same DB all-in-one creation and modification code as for updating DB from an old version
        ' to make sure all database code is run through regression tests on every application upgrade
        Try

            ' A new connection is opened for creation, separate from the one used for dropping.
            If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.VistaDB Then 'VistaDB has different syntax for connecting to database
                Using myConnection As VistaDB.Provider.VistaDBConnection = New VistaDB.Provider.VistaDBConnection(strADOConnect)
                    myConnection.Open()
                    If Not modGlobal.UpdateDbCreateNewTables(myConnection, iOdbcDbEngine) Then bFoundError = True
                End Using
            Else
                Using myConnection As OdbcConnection = New OdbcConnection(strADOConnect)
                    myConnection.Open()
                    If Not modGlobal.UpdateDbCreateNewTables(myConnection, iOdbcDbEngine) Then bFoundError = True
                End Using
            End If

        Catch ex As Exception
            MsgBox("Failed to create new tables: " & ex.Message, , "Mascot Daemon")
            bFoundError = True
        End Try

        ' On failure the cursor is restored and ExitGUI is set before closing, so the tables are
        ' left dropped or only partly created.
        If bFoundError Then
            Me.Cursor = OldCursor
            MsgBox("Mascot Daemon GUI will now exit and must be re-started", , "Mascot Daemon")
            ExitGUI = True
            Me.Close()
            Exit Sub
        End If

        ' At this point, we have created all the table schemas, but the application used to create this backup may have
        ' had different columns. So just add the empty tables, and ask the user to check whether the schemas match, and edit 
        ' the table if necessary.
        MsgBox("If you are restoring a backup file that includes custom columns, use an external application to add these to the empty tables, then press OK." + vbNewLine + vbNewLine + "Otherwise, press OK to continue", , "Mascot Daemon")

        ' Now populate the restored tables from the XML file
        ' we're half-way there at least!

        Dim bEscapeBackslashes As Boolean = False 'set when a mySQL server's sql_mode leaves out NO_BACKSLASH_ESCAPES

        ' For VistaDB, bEscapeBackslashes stays False because the sql_mode check runs only on the
        ' MySQL ODBC path.
        If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.VistaDB Then 'VistaDB has different syntax for connecting to database
            Using myConnection As VistaDB.Provider.VistaDBConnection = New VistaDB.Provider.VistaDBConnection(strADOConnect)
                myConnection.Open()
                ' populate the tables
                Dim myCommand As Object = New VistaDB.Provider.VistaDBCommand()
                myCommand.Connection = myConnection
                myCommand.CommandType = CommandType.Text
                ' A failed fill is reported but does not stop the version row from being inserted
                ' next.
                If Not PopulateTables(myCommand, bEscapeBackslashes, sFileName) Then
                    MsgBox("There was an error when trying to restore the task database, which may be incomplete or unusable.", , "Mascot Daemon")
                End If
                ' The version table is stamped with the current version after filling, so the
                ' restored database is recorded as up to date whatever version made the backup.
                modGlobal.SimpleSQLExecute(myCommand, String.Format("insert into Mascot_Daemon_DB_ver(sVersion) values ('{0}')", MascotDataAccess.MascotDBConnection.CurrentDBVersion))
            End Using
        Else
            Using myConnection As OdbcConnection = New OdbcConnection(strADOConnect)
                myConnection.Open()
                ' populate the tables
                Dim myCommand As Object = New OdbcCommand()
                myCommand.Connection = myConnection
                myCommand.CommandType = CommandType.Text
                ' The session's sql_mode decides how PopulateTables must write backslashes: e.g.
                ' "STRICT_TRANS_TABLES,NO_ENGINE_SUBSTITUTION" lacks the flag and sets
                ' bEscapeBackslashes to True.
                If iOdbcDbEngine = MascotDataAccess.MascotDBConnection.eDbEngine.mySQL Then
                    ' mySQL only. Need to check whether the server_setting "sql_mode" contains the setting "NO_BACKSLASH_ESCAPES".
                    ' If it doesn't, the connection string must add the option StmtExpr=1 when COM communication reads from or writes to the db.
                    myCommand.CommandText = "select @@SESSION.sql_mode"
                    ' ExecuteScalar returns an Object, which Option Strict Off converts to String
                    ' at run time.
                    Dim sSQL_Mode As String = myCommand.ExecuteScalar
                    If Not sSQL_Mode.Contains("NO_BACKSLASH_ESCAPES") Then
                        bEscapeBackslashes = True
                    End If
                End If
                ' The same population call as the VistaDB branch, but with the escaping flag that
                ' the MySQL check may have set.
                If Not PopulateTables(myCommand, bEscapeBackslashes, sFileName) Then
                    MsgBox("There was an error when trying to restore the task database, which may be incomplete or unusable.", , "Mascot Daemon")
                End If
                modGlobal.SimpleSQLExecute(myCommand, String.Format("insert into Mascot_Daemon_DB_ver(sVersion) values ('{0}')", MascotDataAccess.MascotDBConnection.CurrentDBVersion))
            End Using
        End If


        ' Every path that finishes a restore ends here or in the error exit above, and both close
        ' the GUI instead of restarting the service.
        Me.Cursor = OldCursor
        MsgBox("Mascot Daemon GUI will now exit and must be re-started", , "Mascot Daemon")
        ExitGUI = True
        Me.Close()
        Exit Sub

    End Sub

End Class
