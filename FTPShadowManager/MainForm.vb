' Partial Windows Forms class that declares the main window's designer controls, disposes them
' with the form, and holds the constants and state that the form's other code uses. The controls
' include navigation links, a user list with detail editors for remote host, port, path,
' credentials and limits, two block lists, import and export links, and a keep-alive timer.
' Dispose releases the designer's component container before the base form's resources. The
' constructor calls InitializeComponent, which by designer convention creates the controls, so
' they can be used only after it returns. The user dictionary, selected-user name, password hash
' and online GUID list are shared by every method of the class.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is disposed only on an explicit Dispose (disposing True), not during
        ' finalization, when managed objects may already be collected; the null check covers a
        ' form whose designer added no components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Dispose runs whatever the flag is, so the form's window handle and child
        ' controls are released after the container.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach event handlers to these fields; assigning a new
    ''' control to a field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Link_NavWelcome As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_NavUser As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_NavBlock As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_NavOnline As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_NavSetting As System.Windows.Forms.LinkLabel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label_Welcome As System.Windows.Forms.Label
    Friend WithEvents Group_User As System.Windows.Forms.GroupBox
    Friend WithEvents Link_NewUser As System.Windows.Forms.LinkLabel
    Friend WithEvents List_UserList As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Group_UserInfo As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Text_UserName As System.Windows.Forms.TextBox
    Friend WithEvents Check_UserAnonymous As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Link_UserDelete As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_RefreshUserList As System.Windows.Forms.LinkLabel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Text_UserRemotePassword As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Text_UserRemoteAccount As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Text_UserRemotePath As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Numeric_UserRemotePort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Text_UserRemoteIP As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Text_UserLimitedExt As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Check_UserReadonly As System.Windows.Forms.CheckBox
    Friend WithEvents Check_UserEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Link_UserSave As System.Windows.Forms.LinkLabel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Numeric_UserMaxCountPerIP As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Numeric_UserMaxCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Check_UserNeedRedirect As System.Windows.Forms.CheckBox
    Friend WithEvents Group_Block As System.Windows.Forms.GroupBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Link_UserSetPassword As System.Windows.Forms.LinkLabel
    Friend WithEvents List_BlockP As System.Windows.Forms.ListBox
    Friend WithEvents Link_UserSave2 As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_UserDelete2 As System.Windows.Forms.LinkLabel
    Friend WithEvents List_BlockT As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Link_NavUserFromUserInfo As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler may touch the controls
    ''' directly.
    ''' </summary>
    Friend WithEvents Timer_KeepAlive As System.Windows.Forms.Timer
    Friend WithEvents Text_LocalIP As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents ComboBox_SQLServiceMode As System.Windows.Forms.ComboBox
    Friend WithEvents Link_ImportSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_ExportSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel

    ''' <summary>
    ''' Semicolon-separated list of three extensions; splitting on ";" yields asp, aspx and asmx.
    ''' </summary>
    Private Const STR_LIMITEDEXT As String = "asp;aspx;asmx"
    ''' <summary>
    ''' 21 is the well-known FTP control port.
    ''' </summary>
    Private Const INT_FTPPORT As Integer = 21
    Private Const STR_HomePath As String = "/"
    ''' <summary>
    ''' Fixed message text shown for a failed connection to the service.
    ''' </summary>
    Private Const STR_ErrorInRemoting As String = "Cannot connect to the service."
    Private Const STR_FTPShadowSettingDataSet As String = "FTP Shadow Settings"
    ''' <summary>
    ''' Keys use the default string comparer, which is case-sensitive, so "User" and "user" are
    ''' separate entries, and Add with an existing key throws ArgumentException.
    ''' </summary>
    Private UserList As New Dictionary(Of String, MainForm.UserStructure)
    ''' <summary>
    ''' Nothing until code assigns it, so readers must handle the no-selection case.
    ''' </summary>
    Private SelectedUser As String
    Private PasswordHashed As String
    ''' <summary>
    ''' Starts empty; a List allows the same Guid to appear more than once.
    ''' </summary>
    Private OnlineGUID As New List(Of Guid)

    ''' <summary>
    ''' InitializeComponent must run first, because every WithEvents field stays Nothing until it
    ''' does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
