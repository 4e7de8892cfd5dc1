Imports System.Text

''' <summary>
''' The replies the proxy sends to FTP clients itself, each one CRLF-ended FTP reply.
''' </summary>
Friend Module Broadcaster
    ''' <summary>
    ''' Welcome stays Nothing until SendWelcome has run, and every session sends it as its first
    ''' reply, so SendWelcome must run before connections are accepted.
    ''' </summary>
    Public Welcome As Byte()
    Public ReadOnly LoginFailed As Byte() = Reply("530 Login incorrect.")
    Public ReadOnly NeedPassword As Byte() = Reply("331 Password required.")
    ''' <summary>
    ''' Sent in place of NeedPassword when ServerOptions.PasswordEncrypted is set.
    ''' </summary>
    Public ReadOnly NeedPasswordEncrypted As Byte() = Reply("331 Password required; it is checked against its stored hash.")
    Public ReadOnly LoginOK As Byte() = Reply("230 Login successful.")
    ''' <summary>
    ''' Held back for accounts whose stored password starts with "=". Those logins skip PASS, and
    ''' this reply is sent only after the target login succeeds.
    ''' </summary>
    Public ReadOnly LoginOKNotice As Byte() = Reply("230 Login successful, no password needed for this account.")
    Public ReadOnly ServiceError As Byte() = Reply("421 Service not available, closing control connection.")
    ''' <summary>
    ''' The two 421 limits are checked in turn: the total for the user first, then the count from
    ''' one address.
    ''' </summary>
    Public ReadOnly MaxCountReached As Byte() = Reply("421 Too many connections for this user.")
    Public ReadOnly MaxCountPerIPReached As Byte() = Reply("421 Too many connections for this user from your address.")
    Public ReadOnly CwdOK As Byte() = Reply("250 Requested file action okay, completed.")
    Public ReadOnly PwdRoot As Byte() = Reply("257 ""/"" is the current directory.")
    Public ReadOnly FileUnavailable As Byte() = Reply("550 Requested action not taken. File unavailable.")
    Public ReadOnly FileNameNotAllowed As Byte() = Reply("553 Requested action not taken. File name not allowed.")
    Public ReadOnly DataLinkFailed As Byte() = Reply("425 Can't open data connection.")
    Public ReadOnly SitePswdReply As Byte() = Reply("502 Passwords can't be changed through this service.")
    Public ReadOnly CommandNotAllowed As Byte() = Reply("502 Command not allowed.")
    Public ReadOnly PermissionDenied As Byte() = Reply("550 Permission denied.")
    Public ReadOnly FileTypeDenied As Byte() = Reply("553 File type not allowed.")

    ''' <summary>
    ''' Builds Welcome as a 220 reply from the welcome text; a copy that is not registered says so.
    ''' </summary>
    Public Sub SendWelcome(ByVal Text As String)
        If ServerOptions.Registered Then
            Welcome = Reply("220 " & Text)
        Else
            ' "220-" with a hyphen starts a multi-line reply, and the final "220 " line with a
            ' space ends it, so clients read both lines as one greeting.
            Welcome = Reply("220-This copy is not registered." & vbCrLf & "220 " & Text)
        End If
    End Sub

    ''' <summary>
    ''' Encoding.Default is also what FtpSession uses to decode client commands. The appended CRLF
    ''' makes each array one complete reply line.
    ''' </summary>
    Private Function Reply(ByVal Line As String) As Byte()
        Return Encoding.Default.GetBytes(Line & vbCrLf)
    End Function
End Module
