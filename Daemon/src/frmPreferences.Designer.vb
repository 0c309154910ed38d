Partial Friend Class frmPreferences
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdSave As System.Windows.Forms.Button
	Public WithEvents Label_4 As System.Windows.Forms.Label
	Public WithEvents Label_3 As System.Windows.Forms.Label
	Public WithEvents Label_2 As System.Windows.Forms.Label
	Public WithEvents Label_0 As System.Windows.Forms.Label
	Public WithEvents Label_5 As System.Windows.Forms.Label
	Public WithEvents Label_8 As System.Windows.Forms.Label
	Public WithEvents cboAccessType As System.Windows.Forms.ComboBox
	Public WithEvents txtProxy As System.Windows.Forms.TextBox
	Public WithEvents txtTimeout As System.Windows.Forms.TextBox
	Public WithEvents txtUrl As System.Windows.Forms.TextBox
	Public WithEvents optProtocol_0 As System.Windows.Forms.RadioButton
	Public WithEvents optProtocol_1 As System.Windows.Forms.RadioButton
	Public WithEvents TabPageIntranet As System.Windows.Forms.TabPage
	Public WithEvents TabPageDataImport As System.Windows.Forms.TabPage
	Public WithEvents lblOdbcIntro As System.Windows.Forms.Label
	Public WithEvents TabPageODBC As System.Windows.Forms.TabPage
	Public WithEvents Label_9 As System.Windows.Forms.Label
	Public WithEvents Label_10 As System.Windows.Forms.Label
	Public WithEvents Label_11 As System.Windows.Forms.Label
	Public WithEvents Label_13 As System.Windows.Forms.Label
	Public WithEvents Label_14 As System.Windows.Forms.Label
	Public WithEvents Label_16 As System.Windows.Forms.Label
	Public WithEvents txtTimerTick As System.Windows.Forms.TextBox
	Public WithEvents txtNoDataDelay As System.Windows.Forms.TextBox
	Public WithEvents txtLockedOutDelay As System.Windows.Forms.TextBox
	Public WithEvents txtMonitorActionDelay As System.Windows.Forms.TextBox
	Public WithEvents txtFollowerActionDelay As System.Windows.Forms.TextBox
	Public WithEvents txtTaskCheckInterval As System.Windows.Forms.TextBox
	Public WithEvents TabPageTimer As System.Windows.Forms.TabPage
	Public WithEvents txtMascotUserName As System.Windows.Forms.TextBox
	Public WithEvents txtMascotPassword As System.Windows.Forms.TextBox
	Public WithEvents Label_12 As System.Windows.Forms.Label
	Public WithEvents Label_15 As System.Windows.Forms.Label
	Public WithEvents Frame_0 As System.Windows.Forms.GroupBox
	Public WithEvents txtProxyPassword As System.Windows.Forms.TextBox
	Public WithEvents txtProxyUserName As System.Windows.Forms.TextBox
	Public WithEvents Label_18 As System.Windows.Forms.Label
	Public WithEvents Label_17 As System.Windows.Forms.Label
	Public WithEvents Frame_1 As System.Windows.Forms.GroupBox
	Public WithEvents txtWebPassword As System.Windows.Forms.TextBox
	Public WithEvents txtWebUserName As System.Windows.Forms.TextBox
	Public WithEvents Label_20 As System.Windows.Forms.Label
	Public WithEvents Label_19 As System.Windows.Forms.Label
	Public WithEvents Frame_2 As System.Windows.Forms.GroupBox
	Public WithEvents TabPageAuthentication As System.Windows.Forms.TabPage
	Public WithEvents tabPreferences As System.Windows.Forms.TabControl
#End Region 
End Class
