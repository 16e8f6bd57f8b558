''' <summary>How the program was started, which decides how the licence dialog behaves.</summary>
Public Enum StartUpMode
    NotDefined = 0
    Manual = 1
    Automatic = 2
    Repair = 3
    ' The same modes under other names.
    FirstStartProgramNoRetry = NotDefined
    StartProgramNoRetry = Manual
    StartProgramAllowRetry = Automatic
    С_Сервер = Repair
End Enum
