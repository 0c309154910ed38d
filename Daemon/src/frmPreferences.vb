' Declares the preferences form: the controls placed by the Windows Form Designer, and private
' state that form code uses. The controls cover general options, ODBC connection inputs, engine
' priority, encoding, distiller thread count and backup and restore buttons. The constructor
' builds the controls, and Dispose releases the designer's component container before the base
' form is disposed. Alongside the controls sit a string dictionary, a set of ODBC connection
' parameters, parallel arrays for data import entries, and a fixed list of table names.
Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmPreferences
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		' The base form is constructed before InitializeComponent, so the controls it creates are
		' added to a fully initialized form.
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' Disposing is True only for an explicit Dispose call, so managed components are left
		' alone when this runs from finalization.
		If Disposing Then
			' The container stays Nothing when no designer component needed one, so this check
			' prevents a null reference on dispose.
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		' The base form is disposed in both cases, whatever the flag.
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents TabPageGeneral As System.Windows.Forms.TabPage
    Friend WithEvents m_radSearchParmsTextFiles As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents m_chkEventLogInDatabase As System.Windows.Forms.CheckBox
    Friend WithEvents m_radSearchParmsDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents chkInsightIntegration As System.Windows.Forms.CheckBox
    Friend WithEvents cboOdbcDbEngine As System.Windows.Forms.ComboBox
    Friend WithEvents txtOdbcAdditional As System.Windows.Forms.TextBox
    Friend WithEvents txtOdbcServer As System.Windows.Forms.TextBox
    Friend WithEvents txtOdbcPort As System.Windows.Forms.TextBox
    Friend WithEvents txtOdbcDatabase As System.Windows.Forms.TextBox
    Friend WithEvents txtOdbcPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtOdbcUser As System.Windows.Forms.TextBox
    Friend WithEvents cboOdbcDriver As System.Windows.Forms.ComboBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboEnginePriority As System.Windows.Forms.ComboBox
    Friend WithEvents chkUseBatchMode As System.Windows.Forms.CheckBox
    Friend WithEvents chkCommandLineMode As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBackup As System.Windows.Forms.Button
    Friend WithEvents cmdRestore As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboEncoding As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboDistillerThreads As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
#End Region 
	Private RegFiles As MascotLib.StringDictionary

	Private OdbcSettings As ODBC_CONNECTION_PARAMS
	'17/8/2000 Need some way of associating controls on the dataimport
	'tab with information stored in the database
	' 31/08/2000 Allow multiple data import threads by using control arrays
	Private lblDataImport(99) As Label
	''' <summary>
	''' Each array is declared with upper bound 99, so it holds 100 slots indexed 0 to 99. The same
	''' index across the label, text box, button and four string arrays describes one data import
	''' entry.
	''' </summary>
	Private txtDataImport(99) As TextBox
	Private cmdDataImport(99) As Button
	Private strDataImportName(99) As String
	Private strDataImportDescription(99) As String
	Private strDataImportExe_name(99) As String
	Private strDataImportDefault_exe_dir(99) As String
	' Table names
	Private sTableNames() As String = New String() {"Mascot_Daemon_Files", "Mascot_Daemon_Results", "Mascot_Daemon_Tasks", "Mascot_Daemon_Parameters", "Mascot_Daemon_Events", "Mascot_Daemon_DB_ver"}
End Class
