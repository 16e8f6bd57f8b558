' Specializes the replica sync control for building an offline database. It keeps all of the base
' behaviour and only replaces the save dialog title, the log file name pattern and the captions
' that the base class applies in Attach.
Namespace CreditorClaims
Public Class OfflineDatabaseControl : Inherits ReplicaSyncControl

    Public Overrides ReadOnly Property LogTitleName As String
        Get
            Return "Сохранение лога создания автономной базы"
        End Get
    End Property

    Protected Overrides ReadOnly Property LogFileName As String
        Get
            Return "Лог создания автономной базы {0}.txt"
        End Get
    End Property

    Protected Overrides ReadOnly Property Sync As String
        Get
            Return "Создание автономной базы"
        End Get
    End Property

    Protected Overrides ReadOnly Property GroupBoxText As String
        Get
            Return "Переход к автономному режиму"
        End Get
    End Property

    Protected Overrides ReadOnly Property ProcessText As String
        Get
            Return "Идет создание автономной базы"
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSync As Boolean
        Get
            ' Returning False makes the base control hide Label6, Label7 and the success and error
            ' count labels.
            Return False
        End Get
    End Property
End Class
End Namespace
