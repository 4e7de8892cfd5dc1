Imports MainService.SettingExchange

''' <summary>
''' Copies the persisted application settings into the shared fields of MainService.SettingExchange
''' and writes them back. Setting_Load also subscribes Setting_Save to the NeedSave event, so each
''' time that event is raised the current shared values are persisted. Calling Setting_Load more
''' than once adds the handler again, and the settings are then saved once per subscription.
''' </summary>
Module Module_Settings

    Sub Setting_Load()
        Reg = My.Settings.Reg
        ServiceIP = My.Settings.ServiceIP
        ServicePort = My.Settings.ServicePort
        Welcome = My.Settings.Welcome
        DBString = My.Settings.DBString
        DBMode = My.Settings.DBMode
        Block_TryLink_MaxTries = My.Settings.Block_TryLink_MaxTries
        Block_TryLink_MinTime = My.Settings.Block_TryLink_MinTime
        Block_TryLink_BlockTime = My.Settings.Block_TryLink_BlockTime
        Block_TryPassword_MaxTries = My.Settings.Block_TryPassword_MaxTries
        Block_TryPassword_MinTime = My.Settings.Block_TryPassword_MinTime
        Block_TryPassword_BlockTime = My.Settings.Block_TryPassword_BlockTime
        AddHandler NeedSave, AddressOf Setting_Save
    End Sub

    ''' <summary>
    ''' This must list the same fields as Setting_Load. A field left out here would change in memory
    ''' but revert to its saved value on the next start.
    ''' </summary>
    Sub Setting_Save()
        My.Settings.Reg = Reg
        My.Settings.ServiceIP = ServiceIP
        My.Settings.ServicePort = ServicePort
        My.Settings.Welcome = Welcome
        My.Settings.DBString = DBString
        My.Settings.DBMode = DBMode
        My.Settings.Block_TryLink_MaxTries = Block_TryLink_MaxTries
        My.Settings.Block_TryLink_MinTime = Block_TryLink_MinTime
        My.Settings.Block_TryLink_BlockTime = Block_TryLink_BlockTime
        My.Settings.Block_TryPassword_MaxTries = Block_TryPassword_MaxTries
        My.Settings.Block_TryPassword_MinTime = Block_TryPassword_MinTime
        My.Settings.Block_TryPassword_BlockTime = Block_TryPassword_BlockTime
        ' Without Save, the assignments above only update the in-memory settings and are lost when
        ' the process ends.
        My.Settings.Save()
    End Sub

End Module
