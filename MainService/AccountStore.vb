Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Data.OleDb
Imports ManagementInterface
''' <summary>
''' Base for account storage backends: subclasses supply account lookup, editing and the blocked-IP
''' list, while password hashing and quote escaping are shared here.
''' </summary>
Friend MustInherit Class AccountStore
    Friend MustOverride Function GetPasswordHash(ByVal UserName As String) As String
    ''' <summary>
    ''' Returns a Boolean and hands the account's settings back through the ByRef parameters, so
    ''' callers pass in their own variables to be filled.
    ''' </summary>
    Friend MustOverride Function LoadAccount(ByVal UserName As String, ByRef IPEndPoint As Net.IPEndPoint, ByRef AccessID As String, ByRef AccessPass As String, ByRef Path As String, ByRef LimitExt As String, ByRef ReadOnly_ As Boolean, ByRef RedirectionToAnotherServer As Boolean, ByRef MaxCount As Integer, ByRef MaxCountPerIP As Integer, ByRef LocalIP As Net.IPAddress) As Boolean
    Public MustOverride Function Read() As DataSet
    ''' <summary>
    ''' Update and Insert take the same fourteen values in the same order.
    ''' </summary>
    Public MustOverride Function Update(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As Net.IPAddress) As Boolean
    Public MustOverride Function Insert(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As Net.IPAddress) As Boolean
    Public MustOverride Function Delete(ByVal UserName As String) As Boolean
    Public MustOverride Function [Block_Read]() As StructureModule.ListOfIP
    Public MustOverride Function Block_Delete(ByVal IP As Net.IPAddress) As Boolean
    Public MustOverride Function Block_Insert(ByVal IP As Net.IPAddress) As Boolean
    ''' <summary>
    ''' Hashes with MD5 over the ASCII bytes and returns Base64, so the 16-byte digest always
    ''' becomes 24 characters ending in "=="; characters outside ASCII are encoded as '?', so such
    ''' texts can hash alike.
    ''' </summary>
    Friend Function HashPassword(ByVal Text As String) As String
        Dim crypt As New MD5CryptoServiceProvider
        Return Convert.ToBase64String(crypt.ComputeHash(Encoding.ASCII.GetBytes(Text)))
    End Function
    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal, e.g. it's becomes
    ''' it''s.
    ''' </summary>
    Protected Function EscapeQuotes(ByVal SQLcommand As String) As String
        Return Replace(SQLcommand, "'", "''")
    End Function
End Class
