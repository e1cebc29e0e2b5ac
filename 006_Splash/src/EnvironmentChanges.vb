''' <summary>
''' What changed around the shapes, as passed to Shape.NotifyEnvironmentChanged: the settings, or
''' the user level (teacher / user).
''' </summary>
<Flags()> Public Enum EnvironmentChanges
    None = 0
    Settings = 1
    ChangeLevel = 2
End Enum
