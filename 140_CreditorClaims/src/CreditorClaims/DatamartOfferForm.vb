' Dialog where the user accepts the data-showcase offer; IsAcceptDatamart reads and writes the
' checkbox directly. Clicking linkOffert passes the offer URL to Process.Start, so the system's
' default handler opens it. If that fails, it logs and retries with iexplore.exe, and only a
' second failure logs again and warns the user.
Imports Interop.Instruction
Imports OBVEVO.Common

Namespace CreditorClaims
''' <summary>
'''  Форма согласия с офертой передачи данных на витрину
''' </summary>
''' <remarks></remarks>
Public Class DatamartOfferForm
  Inherits Form

#Region " Поля "

  Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DatamartOfferForm))

#End Region

#Region " Свойства "

  ''' <summary>
  ''' No field backs this value: the checkbox state is the only store, so it is valid only while the
  ''' form's controls exist.
  ''' </summary>
  Public Property IsAcceptDatamart() As Boolean
    Get
      Return cbDatamartOffert.Checked
    End Get
    Set(ByVal value As Boolean)
      cbDatamartOffert.Checked = value
    End Set
  End Property

#End Region

#Region " Ссылки на оферту "

  Private Sub OpenDatamartOffert(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkOffert.LinkClicked
    Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.DatamartOffert)

    Try
      Process.Start(url)
    Catch ex As Exception
      _log.Error("Произошла ошибка при открытии оферты на передачу данных на витрину данных в браузере по умолчанию", ex)
      GoTo OpenWithIE
    End Try
    ' Reached only after the first Process.Start succeeds; without it, control would fall into the
    ' fallback label and open the page a second time.
    Exit Sub

OpenWithIE:
    Try
      Process.Start("iexplore.exe", url)
    Catch ex As Exception
      _log.Error("Произошла ошибка при открытии оферты на передачу данных на витрину данных в браузере Internet Explorer", ex)
      ShowMessageError()
    End Try
  End Sub

  Private Sub ShowMessageError()
    Dim builder As New Text.StringBuilder

    builder.Append("Произошла ошибка при открытии публичной оферты на заключение соглашения о взаимодействии ")
    builder.Append("при использовании информационной системы ""Витрина данных LORDATEC"", ")
    builder.Append(" в браузере Internet Explorer.")
    Alert.Warning(Me, builder.ToString())
  End Sub

#End Region

End Class
End Namespace
