' Handles commands from a small document-parameter grid. A resize fits its columns, and
' double-click or Enter hands control back to the owner through the refresh callback passed at
' construction. Right-click, delete and insert are ignored on purpose. Any other id shows a
' warning that the command is not implemented, exceptions show an error box, and the wait cursor
' is restored in every case.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports GARTARO.Common.CS

Namespace CreditorClaims
    Public Class DocumentGridController
        Inherits AMABaseController
        ''' <summary>
        ''' Supplied by the creator and may be Nothing, in which case opening a document does
        ''' nothing.
        ''' </summary>
        Public _refreshCallback As RefreshHandler

#Region " Public Methods & Accessors"

        Public ReadOnly Property CurrentState As DocumentGridState
            Get
                ' Throws if the view's state is not a DocumentGridState.
                Return DirectCast(Me.View.State, DocumentGridState)
            End Get
        End Property

        ' ReSharper disable once UnusedMember.Global
        Public Sub New(ByVal view As IView, ByVal refreshCallback As RefreshHandler)
            MyBase.New(view)
            _refreshCallback = refreshCallback
        End Sub
#End Region


        ' ReSharper disable once CyclomaticComplexity

        ''' <summary>
        ''' выполнить команду
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandId As String)


            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandId

                    Case AppCommands.ResizeCtrl
                        ' Casts the state's view to DocumentGridView to reach its grid.
                        BaseXceedListControl.SetXceedColumnWidth(DirectCast(CurrentState.View, DocumentGridView).Grid, 4)

                    Case AppCommands.RClick, AppCommands.BDelete, AppCommands.BInsert
                        'Do nothing

                    Case AppCommands.DClick, AppCommands.BEnter
                        OpenDocument()

                    Case Else
                        Alert.Warning(Nothing, "Команда " & commandId & " пока не реализована!")

                End Select

            Catch ex As Exception
                Alert.ShowErrorBox(ex)

            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub OpenDocument()
            If _refreshCallback Is Nothing Then
                Return
            Else
                _refreshCallback.Invoke()
            End If

        End Sub

    End Class
End Namespace
