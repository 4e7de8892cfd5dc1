Imports ManagementInterface.StructureModule


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds one user's record as loaded from a row of the first table returned by DB_Read. The
    ''' form keeps these in UserList under the user ID string that is also shown in List_UserList.
    ''' PasswordHashed is either the Base64 MD5 of the password or 24 "=" characters, the marker
    ''' that the form reads as "anonymous".
    ''' </summary>
    Private Class UserStructure
        ''' <summary>
        ''' Base64 of a 16-byte MD5 digest is 24 characters, and Base64 output never starts with
        ''' "=". That is why a leading "=" can safely mark an anonymous user with no password hash.
        ''' </summary>
        Public PasswordHashed As String
        Public IP As String
        Public Port As Integer
        Public AccessID As String
        Public AccessPass As String
        Public Path As String
        Public LimitExt As String
        Public [ReadOnly] As Boolean
        Public NeedRedirection As Boolean
        Public MaxCount As Integer
        Public MaxCountPerIP As Integer
        Public Enabled As Boolean
        Public LocalIP As String
    End Class

    'Variables for users

#Region "Online"

    ''' <summary>
    ''' Sends all six login-attempt and password-attempt blocking values to the service in one call.
    ''' </summary>
    Private Sub Link_BlockSaveSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_BlockSaveSettings.LinkClicked
        Try
            ' Convert.ToInt32 turns each Decimal Value into an Integer and rounds any fraction to
            ' the nearest even number, so 2.5 becomes 2. The order of the arguments must match
            ' Block_Setting_Get and the export columns.
            RemotingObject.Block_Setting_Set(Convert.ToInt32(Numeric_TryLink_MaxTries.Value), Convert.ToInt32(Numeric_TryLink_MinTime.Value), Convert.ToInt32(Numeric_TryLink_BlockTime.Value), Convert.ToInt32(Numeric_TryPassword_MaxTries.Value), Convert.ToInt32(Numeric_TryPassword_MinTime.Value), Convert.ToInt32(Numeric_TryPassword_BlockTime.Value))
        Catch
            ' Every remoting failure in this form follows the same pattern: show a message, then
            ' End, which terminates the whole process rather than just returning.
            MsgBox(STR_ErrorInRemoting)
            End
        End Try
        ' This message only appears after the remote call returned normally, because the Catch
        ' branch never falls through.
        MsgBox("Settings saved.")
    End Sub

    ''' <summary>
    ''' Rebuilds the online-connection view from the service. List_Online rows and OnlineGUID
    ''' entries are kept at matching indexes, so row i's connection ID is OnlineGUID(i).
    ''' </summary>
    Private Sub Link_OnlineRefresh_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_OnlineRefresh.LinkClicked
        'clear old
        List_Online.Items.Clear()
        ' Both collections are cleared together to keep the index pairing; clearing only one would
        ' make the kill and block links act on the wrong connection.
        OnlineGUID.Clear()

        'List new
        Dim AllOnlineUser As ListOfUserInfoStructureWithGUID
        Try
            AllOnlineUser = RemotingObject.Online_List
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try
        ' A Nothing or empty result leaves both collections empty, which is a valid state for the
        ' kill and block handlers.
        If AllOnlineUser Is Nothing Then Exit Sub
        If AllOnlineUser.Count = 0 Then Exit Sub
        For Each I As UserInfoStructureWithGUID In AllOnlineUser
            ' The ID is stored in parallel with the row added next, at the same index.
            OnlineGUID.Add(I.LinkID)
            ' Column 0 holds the IP text and column 1 the name. Link_OnlineBlock reads the IP back
            ' from column 0 and parses it.
            List_Online.Items.Add(New System.Windows.Forms.ListViewItem(New String() {I.IP.ToString, I.Name}))
        Next
    End Sub

    ''' <summary>
    ''' Disconnects the selected session. Only the first selected row is used when several rows are
    ''' selected.
    ''' </summary>
    Private Sub Link_OnlineKill_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_OnlineKill.LinkClicked
        If List_Online.SelectedIndices.Count = 0 Then Exit Sub

        ' The index is valid in OnlineGUID too, because the refresh added one ID per row in the
        ' same order.
        Dim I As Integer = List_Online.SelectedIndices(0)

        Try
            ' Local removal happens only after the service confirms, and the row and its ID are
            ' removed at the same index so the pairing stays intact for the remaining rows.
            If RemotingObject.Online_Kill(OnlineGUID(I)) Then
                List_Online.Items.RemoveAt(I)
                OnlineGUID.RemoveAt(I)
            Else
                MsgBox("Error occurred while delete an IP from block list.")
            End If
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the selected session's IP permanently and then disconnects that session. If the block
    ''' insert is refused, the method exits before the kill, so the session stays connected.
    ''' </summary>
    Private Sub Link_OnlineBlock_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_OnlineBlock.LinkClicked
        If List_Online.SelectedIndices.Count = 0 Then Exit Sub
        Try
            ' The IP comes back from the list text written by Link_OnlineRefresh, which is
            ' IPAddress.ToString output, so Parse accepts it.
            If RemotingObject.Block_Insert(Net.IPAddress.Parse(List_Online.SelectedItems(0).SubItems(0).Text)) Then
                ' Only the visible permanent list is updated. The service's copy is not read back
                ' here.
                List_BlockP.Items.Add(List_Online.SelectedItems(0).SubItems(0).Text)
            Else
                MsgBox("Error occurred while insert a new IP to block list.")
                Exit Sub
            End If
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

        ' This is read after the block succeeded; the selection has not changed in between, so it
        ' still points at the same row and OnlineGUID entry.
        Dim I As Integer = List_Online.SelectedIndices(0)
        Try
            If RemotingObject.Online_Kill(OnlineGUID(I)) Then
                List_Online.Items.RemoveAt(I)
                OnlineGUID.RemoveAt(I)
            Else
                MsgBox("Error occurred while delete an IP from block list.")
            End If
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try
    End Sub

#End Region

#Region "Setting"

    Private Sub Link_SettingRefreshStatus_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_SettingRefreshStatus.LinkClicked
        Try
            ' IIf evaluates both strings and returns Object; the label's Text property receives
            ' the chosen string through implicit conversion.
            Label_ServiceStatus.Text = IIf(RemotingObject.Service_Status(), "Online", "Offline")
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try
    End Sub

    ''' <summary>
    ''' Switches the storage field between a file path and a connection string, and fills in that
    ''' mode's default text. Any text the user had typed is overwritten each time the index changes,
    ''' including when code sets SelectedIndex.
    ''' </summary>
    Private Sub ComboBox_SQLServiceMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_SQLServiceMode.SelectedIndexChanged
        ' Only index 0 is treated as local file; every other index, including -1 when nothing is
        ' selected, takes the SQL branch.
        If ComboBox_SQLServiceMode.SelectedIndex = 0 Then   'Local file
            Label24.Text = "File Path:"
            Text_SettingDBCnnStr.Text = "C:\FTPShadow\Settings.xml"
            Text_SettingDBCnnStr.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            ' File-system autocompletion is turned on only for path entry, where it suggests
            ' existing paths.
            Text_SettingDBCnnStr.AutoCompleteSource = AutoCompleteSource.FileSystem
        Else    'SQL
            Label24.Text = "Database Connection String:"
            Text_SettingDBCnnStr.Text = "Data Source=.\SQLEXPRESS;Database=FTPShadowDatabase;Integrated Security=True"
            Text_SettingDBCnnStr.AutoCompleteMode = AutoCompleteMode.None
            Text_SettingDBCnnStr.AutoCompleteSource = AutoCompleteSource.None
        End If
    End Sub

    ''' <summary>
    ''' Asks the service to start and then refreshes the status label, so the label shows what the
    ''' service reports rather than what the call returned.
    ''' </summary>
    Private Sub Link_SettingStartService_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_SettingStartService.LinkClicked
        Try
            If RemotingObject.Service_Start Then
                MsgBox("Service Started.")
            Else
                MsgBox("Error occurred while starting service.")
            End If
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try
        ' The sender and args are simply passed through; the status handler does not read them.
        Link_SettingRefreshStatus_LinkClicked(sender, e)
    End Sub

    ''' <summary>
    ''' The stop call's result is not examined; the refreshed status label is the only feedback.
    ''' </summary>
    Private Sub Link_SettingStopService_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_SettingStopService.LinkClicked
        Try
            RemotingObject.Service_Stop()
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try
        Link_SettingRefreshStatus_LinkClicked(sender, e)
    End Sub

    ''' <summary>
    ''' Fills the general-settings controls from the service, which writes its values back through
    ''' the arguments.
    ''' </summary>
    Private Sub Link_SettingGetSetting_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_SettingGetSetting.LinkClicked
        Try
            ' The mode is set before the text: choosing a mode puts that mode's default text in the box.
            Dim DBMode As Integer, DBString As String = ""
            ' Control properties passed to a ByRef parameter are copied in before the call and
            ' written back afterwards, so the text boxes and port control receive the service's
            ' values directly. DBMode and DBString are held locally because of the ordering rule
            ' above.
            RemotingObject.Setting_Get(DBMode, _
                DBString, _
                Text_SettingServiceIP.Text, _
                Numeric_SettingServicePort.Value, _
                Text_SettingWelcomeText.Text)
            ' Setting SelectedIndex raises SelectedIndexChanged, which fills in the default text
            ' that the next line then replaces.
            ComboBox_SQLServiceMode.SelectedIndex = DBMode
            Text_SettingDBCnnStr.Text = DBString
        Catch
            MsgBox(STR_ErrorInRemoting)
            End
        End Try

    End Sub

    ''' <summary>
    ''' Validates that the storage field is not empty and then sends all five general settings.
    ''' Whitespace-only text passes this check.
    ''' </summary>
    Private Sub Link_SettingSaveSetting_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_SettingSaveSetting.LinkClicked
        If Text_SettingDBCnnStr.Text = "" Then
            MsgBox("You must input the database connection string.")
        Else
            Try
                ' The argument order matches Setting_Get and the import call, with the mode given
                ' as the combo index, where 0 means local file.
                RemotingObject.Setting_Set(ComboBox_SQLServiceMode.SelectedIndex, Text_SettingDBCnnStr.Text, Text_SettingServiceIP.Text, Convert.ToInt32(Numeric_SettingServicePort.Value), Text_SettingWelcomeText.Text)
            Catch
                MsgBox(STR_ErrorInRemoting)
                End
            End Try
            MsgBox("Settings saved.")

        End If
    End Sub

    ''' <summary>
    ''' Trims the typed key and writes it back to the box, so the confirmation and the loaded key
    ''' use the same text.
    ''' </summary>
    Private Sub Link_SettingRegister_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_SettingRegister.LinkClicked
        Text_SettingLicense.Text = Trim(Text_SettingLicense.Text)

        Select Case Text_SettingLicense.Text
            ' An empty key does nothing, without showing any message.
            Case ""
            Case Else
                ' Answering No leaves the current registration untouched; only Yes reaches
                ' Reg_Load.
                If MsgBox("Do you want to submit this key as your new license key?" & vbCrLf & "Old one will be overwritten.", MsgBoxStyle.YesNo, "New License") = MsgBoxResult.No Then Exit Sub
                Try
                    RemotingObject.Reg_Load(Text_SettingLicense.Text)
                Catch
                    MsgBox(STR_ErrorInRemoting)
                    End
                End Try
        End Select

    End Sub

    Private Sub Link_URLbiz_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_URLbiz.LinkClicked
        ' Process.Start with a web address hands it to the system's default handler for that
        ' scheme.
        System.Diagnostics.Process.Start("http://www.vendor.example")
    End Sub

#End Region

#Region "KeepAlive"

    ''' <summary>
    ''' Runs on Timer_KeepAlive, which MainForm_Load enables. The first failed ping closes the
    ''' program, so a dropped service connection cannot go unnoticed while the form stays open.
    ''' </summary>
    Private Sub Timer_KeepAlive_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_KeepAlive.Tick
        Try
            RemotingObject.KeepAlive()
        Catch ex As Exception
            MsgBox("Lost connection from service.")
            End
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Writes the service's general settings, registration text and the blocking values shown in
    ''' the form to an XML file as a single-row table.
    ''' </summary>
    Private Sub Link_ExportSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_ExportSettings.LinkClicked
        Dim SaveDialog As New SaveFileDialog
        With SaveDialog
            .Title = "Export Settings"
            .FileName = "FTPShadowSystemSetting.xml"
            .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
            'Show savefiledialog
            If .ShowDialog = Windows.Forms.DialogResult.OK Then

                ' Reloads the general-settings controls from the service first, so the exported
                ' values match the service rather than unsaved edits. The blocking values are not
                ' reloaded and are taken as currently shown.
                Link_SettingGetSetting_LinkClicked(sender, e)
                Dim Reg As String = ""
                Try
                    Reg = RemotingObject.Reg_Get
                Catch ex As Exception
                    MsgBox(STR_ErrorInRemoting)
                    End
                End Try
                Try
                    ' The table is given the same name as the DataSet. Import checks both names
                    ' against STR_FTPShadowSettingDataSet, so changing either here breaks
                    ' importing files written by this method.
                    Dim NewSet As New DataSet(STR_FTPShadowSettingDataSet)
                    Dim FTPShadowTable As New DataTable(STR_FTPShadowSettingDataSet)
                    Dim FTPShadowDataRow As DataRow

                    ' Column names are the keys that Link_ImportSettings looks up; a rename must
                    ' be made in both methods.
                    FTPShadowTable.Columns.Add("DBMode", GetType(Integer))
                    FTPShadowTable.Columns.Add("DBString", GetType(String))
                    FTPShadowTable.Columns.Add("ServiceIP", GetType(String))
                    FTPShadowTable.Columns.Add("ServicePort", GetType(Integer))
                    FTPShadowTable.Columns.Add("Welcome", GetType(String))

                    FTPShadowTable.Columns.Add("Reg", GetType(String))
                    FTPShadowTable.Columns.Add("Block_TryLink_MaxTries", GetType(Integer))
                    FTPShadowTable.Columns.Add("Block_TryLink_MinTime", GetType(Integer))
                    FTPShadowTable.Columns.Add("Block_TryLink_BlockTime", GetType(Integer))
                    FTPShadowTable.Columns.Add("Block_TryPassword_MaxTries", GetType(Integer))
                    FTPShadowTable.Columns.Add("Block_TryPassword_MinTime", GetType(Integer))
                    FTPShadowTable.Columns.Add("Block_TryPassword_BlockTime", GetType(Integer))

                    NewSet.Tables.Add(FTPShadowTable)
                    FTPShadowDataRow = FTPShadowTable.NewRow
                    FTPShadowDataRow("DBMode") = ComboBox_SQLServiceMode.SelectedIndex
                    FTPShadowDataRow("DBString") = Text_SettingDBCnnStr.Text
                    FTPShadowDataRow("ServiceIP") = Text_SettingServiceIP.Text
                    FTPShadowDataRow("ServicePort") = Numeric_SettingServicePort.Value
                    FTPShadowDataRow("Welcome") = Text_SettingWelcomeText.Text
                    FTPShadowDataRow("Reg") = Reg
                    FTPShadowDataRow("Block_TryLink_MaxTries") = Numeric_TryLink_MaxTries.Value
                    FTPShadowDataRow("Block_TryLink_MinTime") = Numeric_TryLink_MinTime.Value
                    FTPShadowDataRow("Block_TryLink_BlockTime") = Numeric_TryLink_BlockTime.Value
                    FTPShadowDataRow("Block_TryPassword_MaxTries") = Numeric_TryPassword_MaxTries.Value
                    FTPShadowDataRow("Block_TryPassword_MinTime") = Numeric_TryPassword_MinTime.Value
                    FTPShadowDataRow("Block_TryPassword_BlockTime") = Numeric_TryPassword_BlockTime.Value
                    FTPShadowTable.Rows.Add(FTPShadowDataRow)
                    ' WriteXml without a schema writes plain element text. On import, ReadXml
                    ' therefore infers string columns, which is why import converts each field
                    ' with ToString.
                    NewSet.WriteXml(.FileName)
                    MsgBox("done.")
                Catch ex As Exception
                    MsgBox("Cannot export settings.")
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads a file written by Link_ImportSettings's counterpart, pushes its values to the service,
    ''' and then reloads the form from the service. The four checks throw a bare Exception so that
    ''' any malformed file ends at the single "Cannot import settings." message.
    ''' </summary>
    Private Sub Link_ImportSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_ImportSettings.LinkClicked
        Dim OpenDialog As New OpenFileDialog
        With OpenDialog
            .Title = "Import Settings"
            .FileName = "FTPShadowSystemSetting.xml"
            .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
            .CheckFileExists = True

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    Dim NewSet As New DataSet
                    Dim ReaderSettings As New System.Xml.XmlReaderSettings
                    ' DTDs are rejected and external resources are never fetched, so the file can
                    ' only supply plain element data.
                    ReaderSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                    ReaderSettings.XmlResolver = Nothing
                    Using Reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(.FileName, ReaderSettings)
                        NewSet.ReadXml(Reader)
                    End Using
                    ' ReadXml takes the DataSet name from the root element, so a file with another
                    ' root fails here.
                    If NewSet.DataSetName <> STR_FTPShadowSettingDataSet Then
                        Throw New Exception
                    End If
                    If NewSet.Tables.Count = 0 Then
                        Throw New Exception
                    End If
                    If NewSet.Tables.Contains(STR_FTPShadowSettingDataSet) = False Then
                        Throw New Exception
                    End If
                    Dim FTPShadowTable As DataTable = NewSet.Tables(STR_FTPShadowSettingDataSet)
                    ' Only the first row is applied; any further rows are ignored.
                    If FTPShadowTable.Rows.Count = 0 Then
                        Throw New Exception
                    End If
                    Dim FTPShadowDataRow As DataRow = FTPShadowTable.Rows(0)

                    ' The values arrive as strings and are converted implicitly to the parameter
                    ' types of Setting_Set. Text such as "abc" in an integer column throws and is
                    ' reported as "Cannot import settings."
                    RemotingObject.Setting_Set(FTPShadowDataRow("DBMode").ToString, _
                        FTPShadowDataRow("DBString").ToString, _
                        FTPShadowDataRow("ServiceIP").ToString, _
                        FTPShadowDataRow("ServicePort").ToString, _
                        FTPShadowDataRow("Welcome").ToString)

                    ' The three service calls run in sequence with no undo. If a later one throws,
                    ' the settings sent by the earlier ones remain applied on the service.
                    RemotingObject.Reg_Load(FTPShadowDataRow("Reg").ToString)

                    ' The argument order matches Link_BlockSaveSettings and the export columns.
                    RemotingObject.Block_Setting_Set(FTPShadowDataRow("Block_TryLink_MaxTries").ToString, _
                        FTPShadowDataRow("Block_TryLink_MinTime").ToString, _
                        FTPShadowDataRow("Block_TryLink_BlockTime").ToString, _
                        FTPShadowDataRow("Block_TryPassword_MaxTries").ToString, _
                        FTPShadowDataRow("Block_TryPassword_MinTime").ToString, _
                        FTPShadowDataRow("Block_TryPassword_BlockTime").ToString)
                    MsgBox("done.")

                Catch ex As Exception
                    MsgBox("Cannot import settings.")
                End Try
                ' This runs whether the import succeeded or failed, so the form shows what the
                ' service actually holds after a partial import.
                Link_BlockGetSettings_LinkClicked(sender, e)
                Link_SettingGetSetting_LinkClicked(sender, e)
            End If
        End With
    End Sub
End Class
