''' <summary>
''' The settings the hosts load into the service and save again when NeedSave is raised.
''' </summary>
Public Module SettingExchange
    Public Enum DB_Mode
        XML = 0
        SQL = 1
    End Enum

    Public Reg As String
    Public ServiceIP As String
    Public ServicePort As Integer
    Public Welcome As String
    Public DBString As String
    Public DBMode As DB_Mode

    Public Block_TryLink_MaxTries As Integer
    Public Block_TryLink_MinTime As Integer
    Public Block_TryLink_BlockTime As Integer
    Public Block_TryPassword_MaxTries As Integer
    Public Block_TryPassword_MinTime As Integer
    Public Block_TryPassword_BlockTime As Integer

    Public Event NeedSave()

    Public Sub RaiseNeedSave()
        RaiseEvent NeedSave()
    End Sub
End Module
