Imports System.Security.Cryptography
Imports System.Text
Imports System.Net
Imports ManagementInterface

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Public Methods"
    ''' <summary>
    ''' Enables the keep-alive timer before the first remote calls, then loads the initial data
    ''' through init.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer_KeepAlive.Enabled = True

        init()
    End Sub


    ' Initialize settings.
    Public Sub init()
        ' The handlers reused below take link-click arguments but only pass them along, so a dummy
        ' Link-based instance is enough.
        Dim e As LinkLabelLinkClickedEventArgs
        Dim sender As Object = Me
        e = New LinkLabelLinkClickedEventArgs(New LinkLabel.Link())

        ' The order is users, blocking values, service status, then general settings. Each one
        ' ends the program if the service is unreachable. The permanent and temporary block lists
        ' are not loaded here.
        Link_RefreshUserList_LinkClicked(sender, e)


        Link_BlockGetSettings_LinkClicked(sender, e)
        Link_SettingRefreshStatus_LinkClicked(sender, e)
        Link_SettingGetSetting_LinkClicked(sender, e)
    End Sub

#End Region

#Region "User Management"

#Region "Navigation"

    ' Quick link to welcome.
    Private Sub Link_NavWelcome_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_NavWelcome.LinkClicked
        ' ScrollControlIntoView scrolls the panel only as far as needed to show the control.
        FlowLayoutPanel1.ScrollControlIntoView(Label_Welcome)
    End Sub

    ' Quick link to user management.
    Private Sub Link_NavUser_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_NavUser.LinkClicked
        ' Scrolling to Group_Block first and then to Group_User changes where the second scroll
        ' starts from, so Group_User's final position depends on the first call. The same two-step
        ' pattern appears in several other handlers.
        FlowLayoutPanel1.ScrollControlIntoView(Group_Block)
        FlowLayoutPanel1.ScrollControlIntoView(Group_User)
    End Sub

    ' Quick link to block management.
    Private Sub Link_NavBlock_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_NavBlock.LinkClicked
        FlowLayoutPanel1.ScrollControlIntoView(Group_Block)
    End Sub

    ' Quick link to online.
    Private Sub Link_NavOnline_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_NavOnline.LinkClicked
        FlowLayoutPanel1.ScrollControlIntoView(Group_Setting)
        FlowLayoutPanel1.ScrollControlIntoView(Group_Online)
    End Sub

    ' Quick link to settings.
    Private Sub Link_NavSetting_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_NavSetting.LinkClicked
        FlowLayoutPanel1.ScrollControlIntoView(Group_Setting)
    End Sub

    ' Quick link to contact.
    Private Sub Link_Contact_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_Contact.LinkClicked
        FlowLayoutPanel1.ScrollControlIntoView(Group_Contact)
    End Sub

#End Region

#Region "New User Definition Framework"


    ' Quick link to user settings.
    Private Sub Link_NavUserFromUserInfo_LinkClicked(ByVal sender As System.Object, _
                                                     ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles Link_NavUserFromUserInfo.LinkClicked
        FlowLayoutPanel1.ScrollControlIntoView(Group_User)
    End Sub


    ' Define a new user.
    Private Sub Link_NewUser_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_NewUser.LinkClicked
        ' An empty SelectedUser is what makes Link_UserSave insert a new user instead of updating
        ' one.
        SelectedUser = ""

        ' initialize window
        Group_UserInfo.Visible = True
        Text_UserName.Text = String.Empty
        ' The name can be typed only for new users; selecting an existing user makes it read-only,
        ' because the name is the record key.
        Text_UserName.ReadOnly = False
        Text_UserRemoteIP.Text = String.Empty
        Check_UserAnonymous.Checked = True
        ' 24 "=" characters form the anonymous marker. This has the same length as a real hash and
        ' cannot be mistaken for one, since Base64 never starts with "=".
        PasswordHashed = New StringBuilder().Append("="c, 24).ToString()
        Numeric_UserRemotePort.Value = INT_FTPPORT
        Text_UserRemotePath.Text = STR_HomePath
        Text_UserRemoteAccount.Text = String.Empty
        Text_UserRemotePassword.Text = String.Empty
        Text_LocalIP.Text = "0.0.0.0"
        Check_UserEnabled.Checked = True
        Check_UserReadonly.Checked = False
        Text_UserLimitedExt.Text = STR_LIMITEDEXT
        Numeric_UserMaxCount.Value = 0
        Numeric_UserMaxCountPerIP.Value = 0
        Check_UserNeedRedirect.Checked = True

        ' scroll
        FlowLayoutPanel1.ScrollControlIntoView(Group_Block)
        FlowLayoutPanel1.ScrollControlIntoView(Group_UserInfo)
    End Sub
#End Region

#Region "User Definition Framework"
    ' Reload UserList.
    Private Sub Link_RefreshUserList_LinkClicked(ByVal sender As System.Object, _
                                                 ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles Link_RefreshUserList.LinkClicked
        ' Hides the details panel first so that it never shows a user who might not be in the
        ' reloaded list.
        If Group_UserInfo.Visible Then
            Group_UserInfo.Visible = False

            FlowLayoutPanel1.ScrollControlIntoView(Group_Block)
            FlowLayoutPanel1.ScrollControlIntoView(Group_User)
        End If

        List_UserList.Items.Clear()
        ' The cache and the list box are cleared together, and SelectedUser is reset, so no stale
        ' key survives the reload.
        UserList.Clear()
        SelectedUser = ""

        Dim UserData As DataSet = Nothing
        Try
            UserData = RemotingObject.DB_Read()
        Catch ex As Exception
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

        ' OrElse skips the row count when UserData is Nothing. Only Tables(0) is read, so any
        ' other tables are ignored.
        If UserData Is Nothing OrElse UserData.Tables(0).Rows.Count = 0 Then
            Return
        End If

        For Each row As DataRow In UserData.Tables(0).Rows
            Dim us As New UserStructure
            With us
                .PasswordHashed = row("PasswordHashed").ToString
                .IP = row("IP").ToString
                ' Port, the flags, the counts and LocalIP are assigned from Object through
                ' implicit conversion; a value that cannot convert to the field's type throws
                ' here.
                .Port = row("Port")
                .AccessID = row("AccessID").ToString
                .AccessPass = row("AccessPass").ToString
                .Path = row("Path").ToString
                .LimitExt = row("LimitExt").ToString
                .ReadOnly = row("ReadOnly")
                .NeedRedirection = row("NeedRedirection")
                .MaxCount = row("MaxCount")
                .MaxCountPerIP = row("MaxCountPerIP")
                .Enabled = row("Enabled")
                .LocalIP = row("LocalIP")

            End With

            Dim UserID As String = row("UserID").ToString
            ' The same UserID string is the cache key and the list text.
            ' List_UserList_SelectedIndexChanged looks the record up by the selected text, so the
            ' two must stay identical.
            UserList.Add(UserID, us)
            List_UserList.Items.Add(UserID)
        Next row

    End Sub
#End Region

#Region "User Information Operator Framework"
    ' Change user settings.
    Private Sub List_UserList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles List_UserList.SelectedIndexChanged
        ' Index -1 occurs when the selection is cleared, for example after the selected item is
        ' removed, so the panel is hidden and no user is treated as selected.
        If List_UserList.SelectedIndex < 0 Then
            ' user deleted or not selected
            Group_UserInfo.Visible = False
            SelectedUser = ""
            Return
        End If

        SelectedUser = List_UserList.SelectedItem.ToString
        Text_UserName.Text = SelectedUser
        Text_UserName.ReadOnly = True

        ' The cached record is taken by reference; Link_UserSave later changes this same object
        ' when editing.
        Dim us As UserStructure = UserList(SelectedUser)

        With us
            Text_UserRemoteIP.Text = .IP
            ' A stored marker starting with "=" ticks the anonymous box; a real Base64 hash never
            ' does.
            Check_UserAnonymous.Checked = .PasswordHashed.StartsWith("=")
            ' Keeps the existing hash in the form's field, so saving without setting a new
            ' password writes the old hash back unchanged.
            PasswordHashed = .PasswordHashed
            Numeric_UserRemotePort.Value = .Port
            Text_UserRemotePath.Text = .Path
            Text_UserRemoteAccount.Text = .AccessID
            Text_UserRemotePassword.Text = .AccessPass
            Text_LocalIP.Text = .LocalIP
            Check_UserEnabled.Checked = .Enabled
            Check_UserReadonly.Checked = .ReadOnly
            Text_UserLimitedExt.Text = .LimitExt
            Numeric_UserMaxCount.Value = .MaxCount
            Numeric_UserMaxCountPerIP.Value = .MaxCountPerIP
            Check_UserNeedRedirect.Checked = .NeedRedirection
        End With


        Group_UserInfo.Visible = True

        FlowLayoutPanel1.ScrollControlIntoView(Group_Block)
        FlowLayoutPanel1.ScrollControlIntoView(Group_UserInfo)

    End Sub


    ' Delete user.
    Private Sub Link_UserDelete_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_UserDelete.LinkClicked
        ' The existing comment covers the unreachable case; falling back to the new-user form
        ' leaves the panel in a consistent empty state.
        If SelectedUser = "" Then
            ' It shouldn't occur because user shouldn't be able to click this link when a user has not been selected.
            Link_NewUser_LinkClicked(sender, e)
            Return
        End If

        Try
            ' The user is removed locally only after the service confirms the delete. On failure
            ' the list and cache still match the server.
            If RemotingObject.DB_Delete(SelectedUser) Then
                Group_UserInfo.Visible = False
                UserList.Remove(SelectedUser)
                ' Items.Remove removes by value, which works because the list text equals the key.
                List_UserList.Items.Remove(SelectedUser)

                Link_NavUser_LinkClicked(sender, e)
            Else
                MsgBox("Error occurred while deleting user.")
            End If
        Catch ex As Exception
            MsgBox(STR_ErrorInRemoting)
            End
        End Try


    End Sub

    ' Save user settings.
    Private Sub Link_UserSave_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_UserSave.LinkClicked
        ' When editing, us is the cached object itself, so the fields below change the cache
        ' before DB_Update runs, even if the update is later refused.
        Dim us As UserStructure
        If SelectedUser = "" Then
            us = New UserStructure
        Else
            us = UserList(Me.SelectedUser)
        End If

        ' The name check comes after us is chosen; a new UserStructure created here is discarded
        ' on return.
        If Text_UserName.Text = "" Then
            MsgBox("You must input a user name.")
            Return
        End If

        ' Empty remote fields get defaults, and these are written back into the boxes, so the form
        ' shows exactly what is saved.
        If Text_UserRemoteIP.Text = "" Then Text_UserRemoteIP.Text = "localhost"
        If Text_UserRemoteAccount.Text = "" Then Text_UserRemoteAccount.Text = "Anonymous"
        If Text_UserRemotePassword.Text = "" Then Text_UserRemotePassword.Text = "NotExisted@ftpmail.example"

        Dim lIP As IPAddress
        If IPAddress.TryParse(Text_LocalIP.Text, lIP) = False Then lIP = IPAddress.Any

        With us
            ' With the anonymous box ticked, a fresh marker replaces any stored hash. Otherwise
            ' the hash from selection or from Link_UserSetPassword is saved.
            .PasswordHashed = IIf(Check_UserAnonymous.Checked, New StringBuilder().Append("="c, 24).ToString(), PasswordHashed)
            .IP = Text_UserRemoteIP.Text
            ' Decimal control values become Integer fields through implicit conversion.
            .Port = Numeric_UserRemotePort.Value
            .Path = Text_UserRemotePath.Text
            .AccessID = Text_UserRemoteAccount.Text
            .AccessPass = Text_UserRemotePassword.Text
            .LocalIP = lIP.ToString
            Text_LocalIP.Text = .LocalIP
            .Enabled = Check_UserEnabled.Checked
            .ReadOnly = Check_UserReadonly.Checked
            .LimitExt = Text_UserLimitedExt.Text
            .MaxCount = Numeric_UserMaxCount.Value
            .MaxCountPerIP = Numeric_UserMaxCountPerIP.Value
            .NeedRedirection = Check_UserNeedRedirect.Checked

        End With


        If SelectedUser = "" Then
            Try
                ' The parsed IPAddress is sent rather than the LocalIP string, although both hold
                ' the same address.
                If RemotingObject.DB_Insert(Text_UserName.Text, us.PasswordHashed, us.IP, us.Port, us.AccessID, us.AccessPass, us.Path, us.LimitExt, us.ReadOnly, us.NeedRedirection, us.MaxCount, us.MaxCountPerIP, us.Enabled, lIP) Then
                    ' SelectedUser is set only on success, so a refused insert leaves the form in
                    ' new-user mode for a retry.
                    SelectedUser = Text_UserName.Text
                Else
                    MsgBox("Error occurred while creating user.")
                    Return
                End If

                List_UserList.Items.Add(SelectedUser)

                UserList.Add(SelectedUser, us)
                ' Selecting the new entry raises SelectedIndexChanged, which reloads the form from
                ' the cached record and locks the name box.
                List_UserList.SelectedItem = SelectedUser
            Catch
                MsgBox(STR_ErrorInRemoting)
                End
            End Try
        Else
            Try
                ' Text_UserName is read-only while editing, so it still equals SelectedUser, the
                ' key being updated.
                If RemotingObject.DB_Update(Text_UserName.Text, us.PasswordHashed, us.IP, us.Port, us.AccessID, us.AccessPass, us.Path, us.LimitExt, us.ReadOnly, us.NeedRedirection, us.MaxCount, us.MaxCountPerIP, us.Enabled, lIP) Then
                Else
                    MsgBox("Error occurred while saving user information.")
                    Return
                End If
            Catch
                MsgBox(STR_ErrorInRemoting)
                End
            End Try

        End If

        MsgBox("User information saved.")
    End Sub

    ' Define user password.
    Private Sub Link_UserSetPassword_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_UserSetPassword.LinkClicked
        ' InputBox returns an empty string on Cancel as well as on empty input, so both abort
        ' without changing anything.
        Dim pass As String = InputBox("Please input the new password:", "Set Password")
        If pass = "" Then Return

        ' Only the form's field changes here; nothing reaches the service until the user saves.
        PasswordHashed = PassEncode(pass)
        MsgBox("Password set. Please click ""Save settings"" link to save.")
        ' Unticking anonymous is required, because Link_UserSave would otherwise replace the new
        ' hash with the marker.
        Check_UserAnonymous.Checked = False
    End Sub

    ''' <summary>
    ''' Returns the Base64 MD5 of the password, always 24 characters ending in "==". Encoding.ASCII
    ''' turns every non-ASCII character into "?", so for example "é" and "ü" give the same hash.
    ''' </summary>
    Private Function PassEncode(ByVal Pass As String) As String
        Dim md5 As New MD5CryptoServiceProvider()

        Dim res As Byte() = md5.ComputeHash(Encoding.ASCII.GetBytes(Pass))
        Return Convert.ToBase64String(res)
    End Function

    ' Delete user (second link).
    Private Sub Link_UserDelete2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_UserDelete2.LinkClicked
        Link_UserDelete_LinkClicked(sender, e)
    End Sub

    ' Save user settings (second link).
    Private Sub Link_UserSave2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_UserSave2.LinkClicked
        Link_UserSave_LinkClicked(sender, e)
    End Sub

    ' validate the local ip address.
    Private Sub Text_LocalIP_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text_LocalIP.Leave
        ' Keeps the box non-blank so the IP parse in Link_UserSave has a value; non-blank invalid
        ' text is left for that parse to handle.
        If Trim(Text_LocalIP.Text) = "" Then Text_LocalIP.Text = "0.0.0.0"
    End Sub

#End Region
#End Region


#Region "Blocking Management"
#Region "Permanent Blacklist"
#Region "Refresh List"

    ' refresh list.
    Private Sub Link_BlockPRefresh_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_BlockPRefresh.LinkClicked
        ' The list is cleared before the remote call, so it stays empty if the result is Nothing.
        List_BlockP.Items.Clear()

        Dim lstIP As System.Collections.Generic.List(Of System.Net.IPAddress) = Nothing
        Try
            lstIP = RemotingObject.Block_Read()
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

        If lstIP Is Nothing Then Return

        For Each ip As System.Net.IPAddress In lstIP
            ' Entries are IPAddress.ToString text, which Link_BlockPRemove parses back.
            List_BlockP.Items.Add(ip.ToString)
        Next ip
    End Sub
#End Region


#Region "Add Block IP"
    ' add ip to block list.
    Private Sub Link_BlockPAdd_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_BlockPAdd.LinkClicked
        Dim ip As String = InputBox("Please input the IP address to block. Domain name is NOT supported.", "Add Block IP")
        If ip = "" Then Return

        Dim pIP As System.Net.IPAddress
        ' Only literal IPv4 or IPv6 addresses parse; host names are rejected here and never sent
        ' to the service.
        If System.Net.IPAddress.TryParse(ip, pIP) = False Then
            MsgBox("Wrong IP Format.")
            Return
        End If

        Try
            If RemotingObject.Block_Insert(pIP) Then
                ' The normalised ToString form is listed rather than the typed text, so it matches
                ' what a refresh would show.
                List_BlockP.Items.Add(pIP.ToString)
            Else
                MsgBox("Error occurred while insert a new IP to block list.")
                Return
            End If
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

    End Sub
#End Region

#Region "Remove Block IP"
    ' remove a block ip from block list.
    Private Sub Link_BlockPRemove_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_BlockPRemove.LinkClicked
        If List_BlockP.SelectedIndex < 0 Then Return

        ' Parse cannot fail on list entries, because every entry was written from
        ' IPAddress.ToString.
        Dim pIP As IPAddress = IPAddress.Parse(List_BlockP.SelectedItem.ToString)

        Try
            If RemotingObject.Block_Delete(pIP) Then
                ' Removal happens only after the service confirms; otherwise the entry stays
                ' listed.
                List_BlockP.Items.Remove(List_BlockP.SelectedItem)
            Else
                MsgBox("Error occurred while delete an IP from block list.")
                Return
            End If
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try


    End Sub
#End Region
#End Region


#Region "Temp Block List"

    ' refresh temp block list.
    Private Sub Link_BlockTRefresh_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_BlockTRefresh.LinkClicked
        List_BlockT.Items.Clear()

        Dim TempBlocks As System.Collections.Generic.List(Of StructureModule.TempBlockItemStructure) = Nothing
        Try
            TempBlocks = RemotingObject.Block_Get_Temp
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

        If TempBlocks Is Nothing Then Return

        For Each i As StructureModule.TempBlockItemStructure In TempBlocks
            ' Only the time of day of UnblockTime is shown, in 24-hour form, so an unblock on a
            ' later day looks the same as one today.
            Dim lvi As New System.Windows.Forms.ListViewItem(New String() {i.IP.ToString, i.UnblockTime.ToString("HH:mm:ss")})
            List_BlockT.Items.Add(lvi)
        Next i
    End Sub

    ' remove an ip from temp block list.
    Private Sub Link_BlockTRemove_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_BlockTRemove.LinkClicked
        If List_BlockT.SelectedIndices.Count = 0 Then Return

        Dim ip As System.Net.IPAddress = System.Net.IPAddress.Parse(List_BlockT.SelectedItems(0).SubItems(0).Text)

        Try
            ' The call's result is not checked; the refresh below shows whether the entry is
            ' actually gone.
            RemotingObject.Block_Remove_Temp(ip)
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

        Link_BlockTRefresh_LinkClicked(sender, e)

    End Sub
#End Region


#Region "Get Settings"
    ' get profile.
    Private Sub Link_BlockGetSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_BlockGetSettings.LinkClicked
        ' Each local variable is seeded with the current control value before the call, which
        ' writes the service's values back through its arguments.
        Try
            With RemotingObject
                Dim TryLinkMaxTries As Integer = Numeric_TryLink_MaxTries.Value
                Dim TryLinkMinTime As Integer = Numeric_TryLink_MinTime.Value
                Dim TryLinkBlockTime As Integer = Numeric_TryLink_BlockTime.Value
                Dim TryPasswordMaxTries As Integer = Numeric_TryPassword_MaxTries.Value
                Dim TryPasswordMinTime As Integer = Numeric_TryPassword_MinTime.Value
                Dim TryPasswordBlockTime As Integer = Numeric_TryPassword_BlockTime.Value

                ' The argument order must match Block_Setting_Set: link max tries, link min time,
                ' link block time, then the same three for passwords.
                .Block_Setting_Get(TryLinkMaxTries, TryLinkMinTime, TryLinkBlockTime, TryPasswordMaxTries, TryPasswordMinTime, TryPasswordBlockTime)

                ' Setting Value outside a control's Minimum..Maximum throws
                ' ArgumentOutOfRangeException. That lands in the Catch branch below and ends the
                ' program.
                Numeric_TryPassword_BlockTime.Value = TryPasswordBlockTime
                Numeric_TryPassword_MinTime.Value = TryPasswordMinTime
                Numeric_TryPassword_MaxTries.Value = TryPasswordMaxTries
                Numeric_TryLink_BlockTime.Value = TryLinkBlockTime
                Numeric_TryLink_MinTime.Value = TryLinkMinTime
                Numeric_TryLink_MaxTries.Value = TryLinkMaxTries
            End With
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

    End Sub
#End Region
#End Region

End Class
