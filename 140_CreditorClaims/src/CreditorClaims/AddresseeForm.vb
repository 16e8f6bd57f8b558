Imports OBVEVO.Common

Namespace CreditorClaims
    Public Class AddresseeForm

        ' Выбраный адресат
        Public SelectedAddressee As String
        Public SelectedValue As String

        Public AddresseeMap As New Hashtable()

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

            OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)

        End Sub

        ''' <summary>
        ''' Инициализация. Выбор адресата для документа.
        ''' </summary>
        ''' 
        ''' <param name="corresp">Название документа для вывода в заголовке формы.</param>
        ''' <param name="corresp_date">Дата создания документа.</param>
        Public Sub New(ByVal corresp As String, ByVal corresp_date As DateTime)
            ' This call runs first, so SendScreen reports the designer title, not the document
            ' title set below.
            Me.New()

            ' The date appears in the current culture's default format.
            Me.Text = "Документ «" & corresp & "» (дата создания: " & corresp_date.ToString & ")"

        End Sub

        ''' <summary>
        ''' Добавление адресата в ListBox.
        ''' </summary>
        ''' 
        ''' <param name="Name">Название адресата.</param>
        ''' <param name="Adr">Адрес.</param>
        Public Sub AddAddressee(ByVal Name As String, ByVal Adr As String)

            ' Names are unique keys: a repeated name is ignored and keeps its first address, so
            ' the list and the map stay in step.
            If Not AddresseeMap.ContainsKey(Name) Then
                Me.lbAddressee.Items.Add(Name)
                AddresseeMap.Add(Name, Adr)
            End If

        End Sub

        ' Выбираем первый пункт
        Public Sub SelectFirstAddressee(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
            ' This runs on Load, so addressees added before the form is shown are already listed;
            ' an empty list leaves nothing selected.
            If Me.lbAddressee.Items.Count > 0 Then
                Me.lbAddressee.SelectedIndex = 0
            End If

        End Sub

        Private Sub btnOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOk.Click
            ' With nothing selected, SelectedAddressee and SelectedValue keep their previous
            ' values.
            If Me.lbAddressee.SelectedIndex = -1 Then
                Alert.Warning(Me, "Выберите одно из значений.")
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Return
            End If

            Me.SelectedAddressee = CStr(Me.lbAddressee.SelectedItem)
            ' The address is looked up by the displayed name, which works only because
            ' AddAddressee never lists a name twice.
            Me.SelectedValue = CStr(AddresseeMap.Item(Me.SelectedAddressee))

            Me.Close()
        End Sub

    End Class

End Namespace
