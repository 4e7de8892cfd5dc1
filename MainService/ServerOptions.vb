''' <summary>
''' Options read at start, when a key is registered and once a day.
''' </summary>
Friend Module ServerOptions
    ''' <summary>
    ''' Passwords are stored as MD5/Base64 hashes (AccountStore.HashPassword, the manager's PassEncode).
    ''' </summary>
    Public ReadOnly PasswordEncrypted As Boolean = True
    Public Registered As Boolean

    ''' <summary>
    ''' The copy is registered only when the key decodes and today lies between its dates.
    ''' </summary>
    Public Sub Load()
        ServiceHost._lastResetDate = Now
        Registered = False
        Try
            PatternDecoder.InputText = SettingExchange.Reg
            Registered = PatternDecoder.Decode() = 0 AndAlso PatternDecoder.StartDate <= Today AndAlso Today <= PatternDecoder.EndDate
        Catch ex As Exception
            ' A key that cannot be decoded leaves the copy unregistered.
        End Try
    End Sub
End Module
