''' <summary>
''' Creates the shared Store: XmlAccountStore when DBMode is XML, otherwise SqlFtpAccountStore.
''' </summary>
Module StoreFactory
    Public Store As AccountStore

    Sub InitializeStore()
        If DBMode = DB_Mode.XML Then
            Store = New XmlAccountStore()
        Else
            Store = New SqlFtpAccountStore()
        End If
    End Sub
End Module
