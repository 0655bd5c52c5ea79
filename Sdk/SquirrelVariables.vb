''' <summary>
''' Central file-system locations for the application's data, all built under a Squirrel folder in
''' the user's roaming APPDATA directory.
''' </summary>
Public Module SquirrelVariables
    Public ReadOnly Property SquirrelDataPath As String
        Get
            ' There is no trailing separator, so each derived path adds its own name beginning
            ' with a backslash.
            Return System.Environment.GetEnvironmentVariable("APPDATA") & "\Squirrel"
        End Get
    End Property
    Public ReadOnly Property SqliteDatabasePath As String
        Get
            Return SquirrelDataPath & "\Squirrel.db3"
        End Get
    End Property
    Public ReadOnly Property CachePath As String
        Get
            Return SquirrelDataPath & "\Cache"
        End Get
    End Property
    Public ReadOnly Property SettingsPath As String
        Get
            Return SquirrelDataPath & "\Squirrel.config"
        End Get
    End Property
End Module
