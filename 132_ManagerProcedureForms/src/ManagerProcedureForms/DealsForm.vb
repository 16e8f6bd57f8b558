' Hosts the deals web page in a fixed-border dialog with a DealsBridge as the script object, so
' page script can call into the host. The dialog is sized for screen DPI, and the page is asked to
' save its data when the form closes.
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Deals

Namespace ManagerProcedureForms

  Public Class DealsForm

    Public Sub New()
      InitializeComponent()

      ' Base size at 96 DPI; it is scaled below and converted back to Integer.
      Dim iFormHeight As Integer = 700
      Dim iFormWidth As Integer = 1230
      Using g As Graphics = CreateGraphics()
        Dim dpiX As Integer = g.DpiX
        Dim dpiKoeff As Double = 1
        ' Only larger DPI scales up, so at 144 DPI the factor is 1.5 and the client size becomes
        ' 1845 by 1050; DPI below 96 keeps the base size.
        If (dpiX > 96) Then
          dpiKoeff = dpiX / 96
        End If

        iFormHeight *= dpiKoeff
        iFormWidth *= dpiKoeff
      End Using

      ' Set Client Size
      ClientSize = New System.Drawing.Size(iFormWidth, iFormHeight)

      ' Set attributes
      MaximizeBox = True
      MinimizeBox = False
      FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
      StartPosition = FormStartPosition.CenterParent

      ' Set WebBrowser
      WebBrowser1.ObjectForScripting = New DealsBridge(Me)
      WebBrowser1.ScriptErrorsSuppressed = True
      WebBrowser1.IsWebBrowserContextMenuEnabled = False
      WebBrowser1.AllowWebBrowserDrop = False
      ' The page loads after the bridge is assigned, so script on the page can use the bridge from
      ' its first load.
      WebBrowser1.Navigate(Helpers.PathHelper.DealsIndex)

    End Sub

    ''' <summary>
    ''' Runs the page function SaveJsonToDataBase before closing; if no document has loaded, nothing
    ''' is saved.
    ''' </summary>
    Private Sub FormDeals_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
      Dim currentDocument = WebBrowser1.Document
      If (currentDocument IsNot Nothing) Then
        currentDocument.InvokeScript("SaveJsonToDataBase")
      End If
    End Sub


  End Class
End Namespace
