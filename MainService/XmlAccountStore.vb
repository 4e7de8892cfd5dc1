Imports System.Security.Cryptography
Imports ManagementInterface
''' <summary>
''' Keeps the accounts and the permanent block list as two tables of one DataSet held in memory, and
''' writes the whole DataSet to one XML file after each change; every read is served from memory,
''' and the file is read only in the constructor.
''' </summary>
Friend NotInheritable Class XmlAccountStore
    Inherits AccountStore
    ''' <summary>
    ''' Written as the DataSet name, which becomes the root element of the file; a file that reads
    ''' with any other name makes the constructor throw, because the file exists and the catch
    ''' rethrows.
    ''' </summary>
    Const DataSetName As String = "FTP Shadow Account and IP Block Settings"
    ''' <summary>
    ''' directory and file both come from DBString when the store is built; accountData then holds
    ''' the "FTP" and "PermanenceBlock" tables for the store's whole life.
    ''' </summary>
    Dim directory As String, accountData As DataSet, file As String

    Public Sub New()
        directory = IO.Path.GetDirectoryName(DBString)
        file = DBString
        ' If the directory cannot be checked or made, the path falls back to a fixed default, and
        ' RaiseNeedSave lets the host save the changed DBString.
        Try
            If Not My.Computer.FileSystem.DirectoryExists(directory) Then
                My.Computer.FileSystem.CreateDirectory(directory)
            End If
        Catch ex As Exception
            DBString = "C:\FTPShadow\Settings.xml"
            file = DBString
            RaiseNeedSave()
        End Try
        Try
            ' A missing file is sent into the catch block by a plain exception, where a new
            ' DataSet is built and written.
            If Not My.Computer.FileSystem.FileExists(file) Then
                Throw New Exception()
            End If
            accountData = New DataSet
            ' The file is written without a schema, so on reading the column types are inferred;
            ' this is why later reads take each value through ToString and then CBool or CInt,
            ' which works for typed and text columns alike.
            accountData.ReadXml(file)
            If Not accountData.DataSetName = DataSetName Then Throw New Exception()
            ' A table missing from a readable file is added empty, with the same columns a new
            ' file gets, so later lookups by table name find it; it reaches the file only at the
            ' next Write.
            If Not accountData.Tables.Contains("FTP") Then
                Dim MissingTable As New DataTable("FTP")
                With MissingTable
                    .Columns.Add("UserID", GetType(String))
                    .Columns.Add("PasswordHashed", GetType(String))
                    .Columns.Add("IP", GetType(String))
                    .Columns.Add("Port", GetType(Integer))
                    .Columns.Add("AccessID", GetType(String))
                    .Columns.Add("AccessPass", GetType(String))
                    .Columns.Add("Path", GetType(String))
                    .Columns.Add("LocalIP", GetType(String))
                    .Columns.Add("LimitExt", GetType(String))
                    .Columns.Add("ReadOnly", GetType(Boolean))
                    .Columns.Add("NeedRedirection", GetType(Boolean))
                    .Columns.Add("MaxCount", GetType(Integer))
                    .Columns.Add("MaxCountPerIP", GetType(Integer))
                    .Columns.Add("Enabled", GetType(Boolean))
                End With
                accountData.Tables.Add(MissingTable)
            End If
            If Not accountData.Tables.Contains("PermanenceBlock") Then
                Dim MissingBlock As New DataTable("PermanenceBlock")
                MissingBlock.Columns.Add("BlockedIP", GetType(String))
                accountData.Tables.Add(MissingBlock)
            End If
        Catch ex As Exception
            ' Only a missing file is made anew; one that does not read stops the store instead.
            If My.Computer.FileSystem.FileExists(file) Then Throw
            ' The new DataSet carries DataSetName, so the name check passes when this file is read
            ' at the next start.
            accountData = New DataSet(DataSetName)
            Dim PreTable As New DataTable("FTP")
            With PreTable
                .Columns.Add("UserID", GetType(String))
                .Columns.Add("PasswordHashed", GetType(String))
                .Columns.Add("IP", GetType(String))
                .Columns.Add("Port", GetType(Integer))
                .Columns.Add("AccessID", GetType(String))
                .Columns.Add("AccessPass", GetType(String))
                .Columns.Add("Path", GetType(String))
                .Columns.Add("LocalIP", GetType(String))
                .Columns.Add("LimitExt", GetType(String))
                .Columns.Add("ReadOnly", GetType(Boolean))
                .Columns.Add("NeedRedirection", GetType(Boolean))
                .Columns.Add("MaxCount", GetType(Integer))
                .Columns.Add("MaxCountPerIP", GetType(Integer))
                .Columns.Add("Enabled", GetType(Boolean))
            End With
            accountData.Tables.Add(PreTable)
            Dim preblock As New DataTable("PermanenceBlock")
            preblock.Columns.Add("BlockedIP", GetType(String))
            accountData.Tables.Add(preblock)
            ' A failed first write is ignored, so the store still works from memory, and the file
            ' is first written at the next change that writes successfully.
            Try
                Write()
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the whole file each time; callers set their True result only after this returns, so
    ''' a failed write returns False even though the row change stays in memory.
    ''' </summary>
    Private Sub Write()
        accountData.WriteXml(file)
    End Sub

    Public Overrides Function Block_Delete(ByVal IP As Net.IPAddress) As Boolean
        Dim Return_ As Boolean
        Try
            With accountData.Tables("PermanenceBlock")
                Dim searchRow() As DataRow = .Select("BlockedIP='" & IP.ToString & "'")
                ' Exit Try goes straight to the Return with Return_ still False and nothing
                ' written.
                If searchRow Is Nothing Then Exit Try
                If searchRow.Length <= 0 Then Exit Try
                .Rows.Remove(searchRow(0))
                Write()
                Return_ = True
                ' Reload rebuilds PermanentBlockList from StoreFactory.Store, so IsBlocked sees
                ' the change at once; it runs after Return_ is set, so an exception here still
                ' returns True.
                PermanentBlockList.Reload()
            End With
        Catch ex As Exception
        End Try
        Return Return_
    End Function

    ''' <summary>
    ''' Refuses a duplicate by text: inserting an address that is already listed returns False and
    ''' writes nothing.
    ''' </summary>
    Public Overrides Function Block_Insert(ByVal IP As Net.IPAddress) As Boolean
        Dim Return_ As Boolean
        Try
            With accountData.Tables("PermanenceBlock")
                Dim searchRow() As DataRow = .Select("BlockedIP='" & IP.ToString & "'")
                ' Only the no-match cases jump past Exit Try to AddRow; an existing row reaches
                ' Exit Try and the call returns False.
                If searchRow Is Nothing Then GoTo AddRow
                If searchRow.Length = 0 Then GoTo AddRow
                Exit Try
AddRow:         Dim NewRow As DataRow = .NewRow
                ' Item(0) is BlockedIP, the table's only column.
                NewRow.Item(0) = IP.ToString
                .Rows.Add(NewRow)
                Write()
                Return_ = True
                PermanentBlockList.Reload()
            End With
        Catch ex As Exception
        End Try
        Return Return_
    End Function

    ''' <summary>
    ''' Parses each row into a new list, and an empty table gives an empty list; a single row that
    ''' IPAddress.Parse rejects makes the whole call return Nothing, which Reload treats as no
    ''' blocked address.
    ''' </summary>
    Public Overrides Function Block_Read() As StructureModule.ListOfIP
        Try
            Dim Buffer As New StructureModule.ListOfIP
            With accountData.Tables("PermanenceBlock")
                If .Rows.Count = 0 Then Return Buffer
                For Each dr As DataRow In .Rows
                    Buffer.Add(Net.IPAddress.Parse(dr(0).ToString))
                Next
            End With
            Return Buffer
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes only the first row with that UserID and writes the file; an unknown name returns
    ''' False.
    ''' </summary>
    Public Overrides Function Delete(ByVal UserName As String) As Boolean
        Dim Return_ As Boolean
        Try
            With accountData.Tables("FTP")
                Dim searchRow() As DataRow = .Select("UserID='" & EscapeQuotes(UserName) & "'")
                If searchRow Is Nothing Then Exit Try
                If searchRow.Length <= 0 Then Exit Try
                .Rows.Remove(searchRow(0))
                Write()
                Return_ = True
            End With
        Catch ex As Exception
        End Try
        Return Return_
    End Function

    ''' <summary>
    ''' An existing UserID returns False and leaves the row as it is, so changes must go through
    ''' Update; a Nothing LocalIP throws at its ToString before Rows.Add, so no row is added and the
    ''' call returns False.
    ''' </summary>
    Public Overrides Function Insert(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As Net.IPAddress) As Boolean
        Dim Return_ As Boolean
        Try
            With accountData.Tables("FTP")
                Dim searchRow() As DataRow = .Select("UserID='" & EscapeQuotes(UserName) & "'")
                If searchRow Is Nothing Then GoTo AddRow
                If searchRow.Length = 0 Then GoTo AddRow
                Exit Try
AddRow:         Dim NewRow As DataRow = .NewRow
                NewRow.Item("UserID") = UserName
                NewRow.Item("PasswordHashed") = PasswordHashed
                ' Domain is kept as given in the IP column; LoadAccount passes it to
                ' IpEndPointHelper.ResolveAddress only at login.
                NewRow.Item("IP") = Domain
                NewRow.Item("Port") = Port
                NewRow.Item("AccessID") = AccessID
                NewRow.Item("AccessPass") = AccessPass
                NewRow.Item("Path") = Path
                NewRow.Item("LocalIP") = LocalIP.ToString
                NewRow.Item("LimitExt") = LimitExt
                NewRow.Item("ReadOnly") = ReadOnlyMode
                NewRow.Item("NeedRedirection") = Redirect
                NewRow.Item("MaxCount") = MaxCount
                NewRow.Item("MaxCountPerIP") = MaxCountPerIP
                NewRow.Item("Enabled") = Enabled
                .Rows.Add(NewRow)
                Write()
                Return_ = True
            End With
        Catch ex As Exception
        End Try
        Return Return_
    End Function

    ''' <summary>
    ''' Returns a copy of the FTP table in a new DataSet, so callers can change it without touching
    ''' the store; the PermanenceBlock table is left out.
    ''' </summary>
    Public Overrides Function Read() As DataSet
        Dim newds As New DataSet
        Dim newdt As DataTable = accountData.Tables("FTP").Copy
        newds.Tables.Add(newdt)
        Return newds
    End Function

    ''' <summary>
    ''' Fills the ByRef values from the first row with that UserID and returns True only if every
    ''' field converts; a missing user, a disabled account or any conversion that throws returns
    ''' False, and the ByRef values set before the failing step keep their new values.
    ''' </summary>
    Friend Overrides Function LoadAccount(ByVal UserName As String, ByRef IPEndPoint As Net.IPEndPoint, ByRef AccessID As String, ByRef AccessPass As String, ByRef Path As String, ByRef LimitExt As String, ByRef ReadOnly_ As Boolean, ByRef RedirectionToAnotherServer As Boolean, ByRef MaxCount As Integer, ByRef MaxCountPerIP As Integer, ByRef LocalIP As Net.IPAddress) As Boolean
        Dim Return_ As Boolean
        Try
            With accountData.Tables("FTP")
                Dim searchRow() As DataRow = .Select("UserID='" & EscapeQuotes(UserName) & "'")
                If searchRow Is Nothing Then Exit Try
                If searchRow.Length <= 0 Then Exit Try
                ' CBool accepts the "True" and "False" text that a Boolean column is written as,
                ' so Enabled reads the same whether its column is typed or inferred.
                If Not CBool(searchRow(0).Item("Enabled").ToString) Then Exit Try
                ' A failure in ResolveAddress or in CInt on the Port text ends the call with False
                ' before any other ByRef value is set.
                IPEndPoint = New Net.IPEndPoint(IpEndPointHelper.ResolveAddress(searchRow(0).Item("IP").ToString), CInt(searchRow(0).Item("Port").ToString))
                AccessID = searchRow(0).Item("AccessID").ToString
                AccessPass = searchRow(0).Item("AccessPass").ToString
                Path = searchRow(0).Item("Path").ToString
                LimitExt = searchRow(0).Item("LimitExt").ToString
                ReadOnly_ = CBool(searchRow(0).Item("ReadOnly").ToString)
                RedirectionToAnotherServer = CBool(searchRow(0).Item("NeedRedirection").ToString)
                MaxCount = CInt(searchRow(0).Item("MaxCount").ToString)
                MaxCountPerIP = CInt(searchRow(0).Item("MaxCountPerIP").ToString)
                LocalIP = Net.IPAddress.Parse(searchRow(0).Item("LocalIP").ToString)
                Return_ = True
            End With
        Catch ex As Exception
        End Try
        Return Return_
    End Function

    ''' <summary>
    ''' Only an enabled account returns its stored hash; an unknown user, a disabled one and any
    ''' exception all fall through to the same final Return.
    ''' </summary>
    Friend Overrides Function GetPasswordHash(ByVal UserName As String) As String
        Try
            With accountData.Tables("FTP")
                Dim searchRow() As DataRow = .Select("UserID='" & EscapeQuotes(UserName) & "'")
                If searchRow Is Nothing Then Exit Try
                If searchRow.Length <= 0 Then Exit Try
                If Not CBool(searchRow(0).Item("Enabled").ToString) Then Exit Try
                Return searchRow(0).Item("PasswordHashed").ToString
            End With
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Overwrites every column of the first row with that UserID, UserID included with the same
    ''' value, so a name cannot be changed here; a Nothing LocalIP throws after the earlier columns
    ''' are already set in memory, and no Write happens.
    ''' </summary>
    Public Overrides Function Update(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As Net.IPAddress) As Boolean
        Dim Return_ As Boolean
        Try
            With accountData.Tables("FTP")
                Dim searchRow() As DataRow = .Select("UserID='" & EscapeQuotes(UserName) & "'")
                If searchRow Is Nothing Then Exit Try
                If searchRow.Length <= 0 Then Exit Try
                searchRow(0).Item("UserID") = UserName
                searchRow(0).Item("PasswordHashed") = PasswordHashed
                searchRow(0).Item("IP") = Domain
                searchRow(0).Item("Port") = Port
                searchRow(0).Item("AccessID") = AccessID
                searchRow(0).Item("AccessPass") = AccessPass
                searchRow(0).Item("Path") = Path
                searchRow(0).Item("LocalIP") = LocalIP.ToString
                searchRow(0).Item("LimitExt") = LimitExt
                searchRow(0).Item("ReadOnly") = ReadOnlyMode
                searchRow(0).Item("NeedRedirection") = Redirect
                searchRow(0).Item("MaxCount") = MaxCount
                searchRow(0).Item("MaxCountPerIP") = MaxCountPerIP
                searchRow(0).Item("Enabled") = Enabled
                Write()
                Return_ = True
            End With
        Catch ex As Exception
        End Try
        Return Return_
    End Function
End Class
