Namespace CreditorClaims
    Public Class CompoundKeyForm
        Inherits System.Windows.Forms.Form

        Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CompoundKeyForm))

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

            OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)

        End Sub

        ''' <summary>
        ''' On load, each license from LicenseManager2.ListManagers(True) is pre-checked when it is
        ''' not registered or has expired, so those entries are selected for the request by default.
        ''' </summary>
        Private Sub CompoundKeyForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Try
                Me.lbLicense.BeginUpdate()
                Me.lbLicense.DataSource = LicenseManager2.ListManagers(True)

                Dim i As Integer
                For i = 0 To Me.lbLicense.Items.Count - 1
                    Dim info As LicenseInfo = CType(Me.lbLicense.Items(i), LicenseInfo)
                    Me.lbLicense.SetItemChecked(i, Not info.IsRegistered OrElse info.IsExpired)
                Next i
                Me.lbLicense.EndUpdate()
                ' The save button starts enabled only if that pre-check selected at least one
                ' license.
                Me.btnCPToFile.Enabled = Me.lbLicense.CheckedItems.Count > 0
                ' The form is shifted 100 pixels right and 60 pixels down from its initial
                ' position.
                Me.Left = Me.Left + 100
                Me.Top = Me.Top + 60
            Finally
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End Try
        End Sub

        Private Sub lbLicense_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbLicense.ItemCheck
            ' ItemCheck fires before CheckedItems reflects the change, so the count is adjusted by
            ' the pending value. For example, with one item checked and the user unchecking it, 1
            ' - 1 = 0 disables the button.
            Dim count As Integer = Me.lbLicense.CheckedItems.Count
            If e.NewValue = System.Windows.Forms.CheckState.Checked Then
                count += 1
            Else
                count -= 1
            End If
            Me.btnCPToFile.Enabled = count > 0
        End Sub

        Private Sub btnCPToFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCPToFile.Click
            Try
                Me.SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
                Me.SaveFileDialog.FileName = "Запрос на регистрацию"

                If Me.SaveFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    ' The writer is closed in Finally even if building the text fails. Any
                    ' exception from the dialog, file creation or request building ends in the
                    ' warning below.
                    Dim writer As IO.StreamWriter = IO.File.CreateText(Me.SaveFileDialog.FileName)
                    Try
                        writer.Write(Me.BuildRequestText())
                    Finally
                        writer.Close()
                    End Try
                End If
            Catch ex As Exception
                OBVEVO.Common.Alert.Warning(Me, "Ошибка сохранения данных в файл")
            End Try


        End Sub

        Private Function BuildRequestText() As String
            Dim requests As New ArrayList()
            ' For each checked license, AddManager receives its names and number. The collected
            ' results are then passed together to BuildSignedRequest, which produces the text
            ' written to the file.
            For Each item As LicenseInfo In Me.lbLicense.CheckedItems
                requests.Add(LicenseManager2.AddManager(item.LastName, item.MiddleName, item.FirstName, item.ElrolorNumber, True))
            Next
            Return LicenseKeys.BuildSignedRequest(requests)
        End Function

    End Class

End Namespace
