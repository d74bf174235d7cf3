''' <summary>
''' Starts at 1, so the default value 0 neither reads nor writes a setting.
''' </summary>
Public Enum EnuSetSaveSetting
    GetSetting = 1
    SaveSetting = 2
End Enum
