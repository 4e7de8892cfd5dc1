' Stores FTP login accounts and a permanent list of blocked IP addresses in SQL Server tables.
' Each method opens its own connection from SettingExchange.DBString, runs one statement and
' closes the connection in Finally. Database errors are caught and reported as an empty string,
' False or Nothing rather than thrown. GetPasswordHash and LoadAccount serve the login path; the
' other methods let management code list, change and remove rows. The block-list writes call
' PermanentBlockList.Reload after a row changes, so the in-memory list follows the table.
Imports System.Net

Friend NotInheritable Class SqlFtpAccountStore
    Inherits AccountStore

    ''' <summary>
    ''' Returns the stored hash only for a user whose row has Enabled=1. An unknown user, a disabled
    ''' user and a database failure all give "", so a caller cannot tell them apart. A Nothing
    ''' userName is sent as "".
    ''' </summary>
    Friend Overrides Function GetPasswordHash(ByVal userName As String) As String
        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As New Data.SqlClient.SqlCommand
        With command
            .Connection = connection

            .CommandText =
                "SELECT [PasswordHashed] FROM [FTP] WHERE [UserID]=@UserID AND [Enabled]=1"
            .Parameters.AddWithValue("@UserID", If(userName, ""))
        End With

        Try

            connection.Open()

            Dim reader As Data.SqlClient.SqlDataReader
            reader = command.ExecuteReader()
            ' Only the first row is read; the query has no ORDER BY, so if several rows share a
            ' UserID, which one wins is not fixed.
            If Not reader.Read() Then
                reader.Close()
                Return ""
            End If
            ' A NULL hash arrives as DBNull, whose ToString gives "", the same as a missing user.
            Dim passwordHash As String = reader(0).ToString
            reader.Close()
            Return passwordHash
        Catch ex As Exception
            Return ""
        Finally
            command = Nothing
            ' Runs on every path, including the early Return for no row and the Catch.
            connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Fills the ByRef outputs from the user's row, returning True only when every field converts.
    ''' Unlike GetPasswordHash, this query does not check Enabled. Outputs are assigned one by one,
    ''' so after a failure partway through, fields assigned earlier keep their new values while
    ''' False is returned.
    ''' </summary>
    Friend Overrides Function LoadAccount(ByVal userName As String,
                                          ByRef endPoint As IPEndPoint,
                                          ByRef accessId As String,
                                          ByRef accessPass As String,
                                          ByRef path As String,
                                          ByRef limitExt As String,
                                          ByRef readOnlyMode As Boolean,
                                          ByRef redirect As Boolean,
                                          ByRef maxCount As Integer,
                                          ByRef maxCountPerIP As Integer,
                                          ByRef localIP As IPAddress) As Boolean

        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As New Data.SqlClient.SqlCommand
        With command
            .Connection = connection

            ' The column order here must match the order of the reads below. SequentialAccess
            ' allows columns to be read only in increasing ordinal order, so reading them out of
            ' order throws, and the method returns False.
            .CommandText =
"SELECT [IP],[Port],[AccessID],[AccessPass],[Path],[LimitExt],[ReadOnly],[NeedRedirection],[MaxCount],[MaxCountPerIP],[LocalIP] From [FTP] Where [UserID]=@UserID"
            .Parameters.AddWithValue("@UserID", If(userName, ""))
        End With

        Dim reader As Data.SqlClient.SqlDataReader = Nothing
        Try

            connection.Open()

            reader = command.ExecuteReader(Data.CommandBehavior.SequentialAccess)
            If Not reader.Read() Then
                Return False
            End If

            Dim host As String = reader(0).ToString
            ' A NULL or non-numeric Port makes CInt throw, which yields False.
            Dim port As Integer = CInt(reader(1))

            ' Only the first resolved IPv4 address is used. A failed lookup or an empty result
            ' throws and the method returns False.
            endPoint = New IPEndPoint(IpEndPointHelper.ResolveAddress(host), port)
            accessId = reader(2).ToString
            accessPass = reader(3).ToString
            path = reader(4).ToString
            ' Makes the path rooted. For example, "data/in" becomes "/data/in", and an empty Path
            ' becomes "/".
            If Not path.StartsWith("/") Then
                path = "/" & path
            End If
            limitExt = reader(5).ToString
            ' Bit columns convert through CBool; a NULL here throws and yields False.
            readOnlyMode = CBool(reader(6))
            redirect = CBool(reader(7))
            maxCount = CInt(reader(8))
            maxCountPerIP = CInt(reader(9))
            If Not IPAddress.TryParse(reader(10).ToString, localIP) Then
                localIP = IPAddress.Any
            End If

            reader.Close()
            Return True
        Catch ex As Exception
            Return False
        Finally
            reader = Nothing
            command = Nothing
            connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the whole FTP table ordered by UserID, or Nothing on any error. Fill opens and
    ''' closes the connection itself.
    ''' </summary>
    Public Overrides Function Read() As System.Data.DataSet
        Dim adapter As New Data.SqlClient.SqlDataAdapter("SELECT * From [FTP] Order By [UserID]",
                                                         SettingExchange.DBString)
        Dim dataSet As New System.Data.DataSet
        Try
            adapter.Fill(dataSet)
            Return dataSet
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every column of the row whose UserID matches. It returns True when at least one row
    ''' changed, and False when no row matches or the statement fails. Domain is stored in the IP
    ''' column.
    ''' </summary>
    Public Overrides Function Update(ByVal UserName As String, ByVal PasswordHashed As String,
                                     ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String,
                                     ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String,
                                     ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean,
                                     ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer,
                                     ByVal Enabled As Boolean, ByVal LocalIP As IPAddress) As Boolean
        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As New Data.SqlClient.SqlCommand
        With command
            .Connection = connection
            ' Numbers are formatted into the SQL text, and booleans as 1 or 0. The string fields
            ' go through parameters, with Nothing sent as "". This text is built before the Try,
            ' so a Nothing LocalIP throws to the caller instead of returning False.
            .CommandText =
                "UPDATE [FTP] SET [PasswordHashed]=@PasswordHashed,[IP]=@IP" &
                ",[Port]=" & Port.ToString & ",[AccessID]=@AccessID,[AccessPass]=@AccessPass" &
                ",[Path]=@Path,[LimitExt]=@LimitExt" &
                ",[ReadOnly]=" &
                IIf(ReadOnlyMode, "1", "0") & ",[NeedRedirection]=" & IIf(Redirect, "1", "0") & ",[MaxCount]=" &
                MaxCount.ToString &
                ",[MaxCountPerIP]=" & MaxCountPerIP.ToString & ",[Enabled]=" & IIf(Enabled, "1", "0") &
                ",[LocalIP]='" & LocalIP.ToString & "' From [FTP] Where [UserID]=@UserID"
            .Parameters.AddWithValue("@PasswordHashed", If(PasswordHashed, ""))
            .Parameters.AddWithValue("@IP", If(Domain, ""))
            .Parameters.AddWithValue("@AccessID", If(AccessID, ""))
            .Parameters.AddWithValue("@AccessPass", If(AccessPass, ""))
            .Parameters.AddWithValue("@Path", If(Path, ""))
            .Parameters.AddWithValue("@LimitExt", If(LimitExt, ""))
            .Parameters.AddWithValue("@UserID", If(UserName, ""))
        End With
        Dim result As Boolean
        Try
            connection.Open()
            result = command.ExecuteNonQuery > 0
        Catch ex As Exception
            result = False
        Finally
            command = Nothing
            connection.Close()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Adds one account row. Any database error, such as a rejected duplicate row, returns False.
    ''' </summary>
    Public Overrides Function Insert(ByVal UserName As String, ByVal PasswordHashed As String,
                                     ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String,
                                     ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String,
                                     ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean,
                                     ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer,
                                     ByVal Enabled As Boolean, ByVal LocalIP As IPAddress) As Boolean
        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As Data.SqlClient.SqlCommand = New Data.SqlClient.SqlCommand
        With command
            .Connection = connection
            ' VALUES has no column list, so the position of each value must follow the table's own
            ' column order. Here LocalIP sits between Path and LimitExt, unlike its place in the
            ' LoadAccount SELECT. Like Update, this text is built outside the Try, so a Nothing
            ' LocalIP throws to the caller.
            .CommandText =
                "INSERT INTO [FTP] VALUES(@UserID,@PasswordHashed,@IP," & Port.ToString &
                ",@AccessID,@AccessPass,@Path,'" & LocalIP.ToString &
                "',@LimitExt," & IIf(ReadOnlyMode, "1", "0") & "," &
                IIf(Redirect, "1", "0") &
                "," & MaxCount.ToString & "," & MaxCountPerIP.ToString & "," & IIf(Enabled, "1", "0") & ")"
            .Parameters.AddWithValue("@UserID", If(UserName, ""))
            .Parameters.AddWithValue("@PasswordHashed", If(PasswordHashed, ""))
            .Parameters.AddWithValue("@IP", If(Domain, ""))
            .Parameters.AddWithValue("@AccessID", If(AccessID, ""))
            .Parameters.AddWithValue("@AccessPass", If(AccessPass, ""))
            .Parameters.AddWithValue("@Path", If(Path, ""))
            .Parameters.AddWithValue("@LimitExt", If(LimitExt, ""))
        End With
        Try
            connection.Open()
            Return command.ExecuteNonQuery > 0
        Catch ex As Exception
            Return False
        Finally
            command = Nothing
            connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when a row was removed; an unknown user gives False.
    ''' </summary>
    Public Overrides Function Delete(ByVal UserName As String) As Boolean
        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As New Data.SqlClient.SqlCommand
        With command
            .Connection = connection
            .CommandText = "DELETE FROM [FTP] WHERE [UserID]=@UserID"
            .Parameters.AddWithValue("@UserID", If(UserName, ""))
        End With
        Try
            connection.Open()
            Return command.ExecuteNonQuery > 0
        Catch ex As Exception
            Return False
        Finally
            command = Nothing
            connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads the first column of each block row as an address. An empty table gives an empty list,
    ''' but one unparsable value makes the whole result Nothing rather than a partial list.
    ''' </summary>
    Public Overrides Function Block_Read() As ManagementInterface.StructureModule.ListOfIP
        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As New Data.SqlClient.SqlCommand
        With command
            .Connection = connection
            .CommandText = "SELECT * From [PermanenceBlock] Order By [IP]"
        End With
        Dim list As New ManagementInterface.StructureModule.ListOfIP
        Dim reader As Data.SqlClient.SqlDataReader = Nothing
        Try
            connection.Open()
            reader = command.ExecuteReader(Data.CommandBehavior.SequentialAccess)
            Do While reader.Read()
                ' IPAddress.Parse reads back the text that Block_Insert wrote using IP.ToString.
                list.Add(IPAddress.Parse(reader(0).ToString))
            Loop
            reader.Close()
            Return list
        Catch ex As Exception
            Return Nothing
        Finally
            reader = Nothing
            command = Nothing
            connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Matches the row by the exact text of IP.ToString, so a row is found only when its stored
    ''' text has that same form. The text is built before the Try, so a Nothing IP throws to the
    ''' caller.
    ''' </summary>
    Public Overrides Function Block_Delete(ByVal IP As IPAddress) As Boolean
        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As New Data.SqlClient.SqlCommand
        With command
            .Connection = connection
            .CommandText = "Delete From [PermanenceBlock] Where IP='" & IP.ToString & "'"
        End With
        Try
            connection.Open()
            ' Reload runs only when a row was removed, keeping PermanentBlockList in step with the
            ' table without reloading for no change.
            If command.ExecuteNonQuery > 0 Then
                ' Reload runs inside the Try, so if it throws, the row is already gone but the
                ' method returns False.
                PermanentBlockList.Reload()
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        Finally
            command = Nothing
            connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Stores the address as IP.ToString text, the form that Block_Read and Block_Delete expect.
    ''' </summary>
    Public Overrides Function Block_Insert(ByVal IP As IPAddress) As Boolean
        Dim connection As New Data.SqlClient.SqlConnection(SettingExchange.DBString)
        Dim command As New Data.SqlClient.SqlCommand
        With command
            .Connection = connection
            ' A database error, such as a rejected duplicate row, lands in the Catch and returns
            ' False.
            .CommandText = "INSERT INTO [PermanenceBlock] Values('" & IP.ToString & "')"
        End With
        Try
            connection.Open()
            If command.ExecuteNonQuery <= 0 Then
                Return False
            End If
            ' Reload happens only after the row is stored, so PermanentBlockList never picks up an
            ' address the table lacks.
            PermanentBlockList.Reload()
            Return True
        Catch ex As Exception
            Return False
        Finally
            command = Nothing
            connection.Close()
        End Try
    End Function

End Class
