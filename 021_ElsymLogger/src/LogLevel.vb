''' <summary>
''' Both the level of an entry and the threshold of a logger: an entry is written when its level is
''' at most the logger's LogLevel. NoLogging entries are never written.
''' </summary>
Public Enum LogLevel
    NoLogging = 0
    SilentErrorsOnly = 1
    [Error] = SilentErrorsOnly
    ERR = SilentErrorsOnly
    Critical = SilentErrorsOnly
    Minimum = 2
    LOG_WARN = Minimum
    Normal = 3
    Information = Normal
    MaximumLogging = 4
    Debug = MaximumLogging
End Enum
