''' <summary>The settings window's categories, in the order of its pages.</summary>
Public Enum SettingsForms
    General_settings = 0
    Messenger_settings = 1
    IM_settings = 2
    Alert_settings = 3
    Pinned_settings = 4
    Webcam_settings = 5
    Facebook_settings = 6
    Protection_settings = 7
End Enum
