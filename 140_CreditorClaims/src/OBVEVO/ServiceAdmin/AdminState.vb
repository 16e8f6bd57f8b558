' Holds admin-screen state over a view that must be an AdminForm. It keeps a lazily loaded list of
' active users with a Russian-worded count, a license check and a disk check for data under
' Program Files. The list comes from LegacyBO on the first read of UserDB and stays cached until
' RefreshUserDB replaces it.
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace OBVEVO.ServiceAdmin
    Public Class AdminState
        Inherits BaseState

        Public IsMoreUserDB As Boolean
        Private m_userDB As SortedList = Nothing
        Public ExitAppOnClose As Boolean = True

#Region " Init "
        Public Sub New(ByVal view As OBVEVO.UIBase.IView)
            MyBase.New(view)
        End Sub
#End Region

#Region " Property "
        Public ReadOnly Property AdminForm() As ManagerProcedureForms.AdminForm
            Get
                ' CType throws InvalidCastException if the view given to the constructor is not an
                ' AdminForm.
                Return CType(Me.View, ManagerProcedureForms.AdminForm)
            End Get
        End Property

        Public ReadOnly Property UserDB() As SortedList
            Get
                ' A Nothing result is not cached, so the next read queries LegacyBO again.
                If (m_userDB Is Nothing) Then
                    RefreshUserDB()
                End If
                Return m_userDB
            End Get
        End Property

        Public ReadOnly Property CountUserDB() As String
            Get
                Dim count As Integer = UserDB.Keys.Count
                Dim result As String

                ' Picks the Russian noun form by count: 1 takes the singular, 2 to 4 the genitive
                ' singular, and 0 or 5 and above the genitive plural; for example, 3 gives "3
                ' пользователя".
                If (count = 0) Then
                    result = String.Format("0 пользователей")
                ElseIf (count = 1) Then
                    result = String.Format("1 пользователь")
                ElseIf (count > 1 AndAlso count < 5) Then
                    result = String.Format("{0} пользователя", count)
                Else
                    result = String.Format("{0} пользователей", count)
                End If
                Return result
            End Get
        End Property
#End Region

#Region " Methods "
        Public Sub RefreshUserDB()
            m_userDB = LegacyBO.GetActiveUserList()
        End Sub

        Public ReadOnly Property HasValidLicence As Boolean
            Get
                ' Nothing is cached here, so each read calls ActivateAnyManager again.
                Return CreditorClaims.LicenseManager2.ActivateAnyManager()
            End Get
        End Property

        Public Shared ReadOnly Property IsMoveData As Boolean
            Get
                ' This is re-evaluated on every read. It is false if the database file is missing,
                ' and true if that path or an existing AConnectedFMRoot directory contains
                ' "Program Files" with this exact casing; for example, C:\Program
                ' Files\App\base.adb gives true.
                Dim prefix As String = "Program Files"
                Dim adbFileExists As Boolean

                adbFileExists = System.IO.File.Exists(OBVEVO.Common.Settings.Instance.ADBPath)

                If adbFileExists = False Then
                    Return False
                End If

                If OBVEVO.Common.Settings.Instance.ADBPath.IndexOf(prefix) <> -1 Then
                    Return True
                End If

                If System.IO.Directory.Exists(OBVEVO.Common.Settings.Instance.AConnectedFMRoot) AndAlso
                   OBVEVO.Common.Settings.Instance.AConnectedFMRoot.IndexOf(prefix) <> -1 Then
                    Return True
                End If

                Return False
            End Get
        End Property


#End Region

    End Class
End Namespace
