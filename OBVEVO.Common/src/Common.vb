''' <summary>
''' Program-wide state. The edition flags are set by the program's licence code once the licence
''' has been read; until then every flag is False.
''' </summary>
Public Module Common
    Public g_IsEnterprise As Boolean
    Public g_IsProPlus As Boolean
    Public g_IsPro As Boolean
    Public g_IsLite As Boolean
End Module
