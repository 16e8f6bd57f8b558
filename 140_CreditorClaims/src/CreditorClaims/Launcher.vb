Imports System.Windows.Forms.Integration
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace CreditorClaims

    ''' <summary>
    ''' What the login form found at start: the licence of the manager who logged in and the screen
    ''' size; and the steps the admin form takes on its way back to the login form.
    ''' </summary>
    Public Class Launcher

        Friend Shared Host As LicenseInfo
        Friend Shared IsSmallScreen As Boolean
        Friend Shared IsMediumScreen As Boolean

        ''' <summary>Opens the database the settings name; False (with a warning) when it cannot be used.</summary>
        Friend Shared Function PrepareDatabase() As Boolean
            Dim status As DB.StatusDB = WorkspaceState.GetStatusDB(True)
            If status = DB.StatusDB.Ok OrElse status = DB.StatusDB.UpdateNeeded Then Return True
            Alert.Warning(GAppContext.Instance.MainForm, String.Format("Не удалось открыть базу данных '{0}'", IO.Path.GetFileName(Settings.Instance.ADBPath)))
            Return False
        End Function

        ''' <summary>Reloads the user names of the open login window.</summary>
        Friend Shared Sub LoadUserNames()
            For Each openForm As Form In Application.OpenForms
                For Each elementHost As ElementHost In openForm.Controls.OfType(Of ElementHost)()
                    Dim loginUI As OBVEVO.UI.FormLoginUI = TryCast(elementHost.Child, OBVEVO.UI.FormLoginUI)
                    If loginUI IsNot Nothing Then loginUI.LoadData()
                Next
            Next
        End Sub

    End Class
End Namespace
