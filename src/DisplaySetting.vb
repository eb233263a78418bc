''' <summary>
''' Contract for a setting that loads from and saves to a string and signals changes.
''' </summary>
Public Interface DisplaySetting

    Delegate Sub SettingChangedEventHandler()
    Event SettingChanged As SettingChangedEventHandler

    ReadOnly Property IsFeature() As Boolean

    Sub Load(ByRef Setting As String)
    Function Save() As String

End Interface
