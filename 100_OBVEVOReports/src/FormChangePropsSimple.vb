' Implements a small dialog that edits the value of one row of an Xceed grid, chosen by row index.
' The constructor stores the row index, the old value and the context IDs, and adds the row's
' "name" cell to the title. On load, DispProps picks an editing type from the old value and the
' row's datasource and dataname cells, and lays out the form. OK copies the text into ResultText
' and closes; Cancel closes without setting it.
Imports OBVEVO.Common
Imports OBVEVO.Common.Converters
Imports log4net

Public Class FormChangePropsSimple

    Inherits Form


    Protected Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(FormChangeProps))



Protected m_RowNumber As Integer

Protected m_oldValue As String
Protected _grid As Xceed.Grid.GridControl
    Protected _gen As BaseGenerator
Protected _lstIds As New ArrayList()
Protected _ManProcId As Guid
Protected _ManagerID As Guid
Protected _ProcedureID As Guid
Protected _DeptorID As Guid
    Public _Type As String ' Тип Value
    Public ResultText As String
''' <summary>
''' Splits dataname at dots so the type checks below look only at its first segment.
''' </summary>
Protected SepChar As Char() = {("."c)}

    ''' <summary>
    ''' When True, ALERT and DisplayError still log but show no message boxes.
    ''' </summary>
    Public IsUnderTesting As Boolean = False

    Private _Context As GenerationContext

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


    ''' <summary>
    ''' Everything but the designer state comes from here; the parameterless constructor leaves the
    ''' row fields unset, so DispProps and the row properties need this overload.
    ''' </summary>
    Public Sub New(ByVal Context As GenerationContext, ByVal gen As BaseGenerator, ByVal ManProcId As Guid, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid, ByVal RowNumber As Integer, ByVal RowValue As String, ByVal grid As Xceed.Grid.GridControl)
        Me.New()

        _ManProcId = ManProcId
        _ManagerID = ManagerID
        _ProcedureID = ProcedureID
        _DeptorID = DeptorID
        _Context = Context

_gen = gen
m_RowNumber = RowNumber
m_oldValue = RowValue
_grid = grid

                Me.Text = CStr(Me.Text + (" - " & _grid.DataRows(m_RowNumber).Cells("name").Value))

    End Sub


    Private ReadOnly Property DataSource() As String
        Get
            ' Upper-casing lets DispProps compare against upper-case literals whatever case the
            ' cell holds.
            Return CType(_grid.DataRows(m_RowNumber).Cells("datasource").Value, String).ToUpper
        End Get
    End Property
    Private ReadOnly Property DataName() As String
        Get
            Return CType(_grid.DataRows(m_RowNumber).Cells("dataname").Value, String).ToUpper
        End Get
    End Property

    Private Sub FormChangeProps_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        DispProps()
    End Sub


Private Sub DispProps()

' A value that parses as a long-year date string switches the form into date mode. Any other value
' is typed by its dataname.
If Not Util.IsDateString(m_oldValue.Trim, Util.DateFormat.LongYear) Then
If DataSource = "PRECONSTRUCTED" Then
	' For example, dataname "DeptorEmployer.Name" becomes "DEPTOREMPLOYER.NAME", and its first
	' segment gives type "int".
	If ((DataName.Split(SepChar))(0) = "DEPTOREMPLOYER") OrElse (DataName = "CLAIM.COUNT") Then
		_Type = "int"
		' The jump skips hiding the picker and the "text" type, so only the value is copied into
		' the box.
		GoTo DispPropsEx
	End If
End If
If DataSource = "PRECONSTRUCTED" Then
	If (DataName.Split(SepChar))(0) = "DEPTORBALANCEPRICE" OrElse (DataName.Split(SepChar))(0) = "INCREASEASSET" OrElse (DataName.Split(SepChar))(0) = "SUMCONTENTDEMAND" OrElse (DataName.Split(SepChar))(0) = "SUMINCLDEMAND" Then
		_Type = "currency"
		GoTo DispPropsEx
	End If
End If
dtPicker.Visible = False
_Type = "text"
DispPropsEx:
txtValue.Text = m_oldValue
Else
dtPicker.Visible = True
dtPicker.DateFormat = Util.DateFormat.ShortYear
' Narrows the text box and form so the date picker fits beside the box, 2 pixels to its right.
txtValue.Width = 234
Me.Width -= 136
m_oldValue = m_oldValue.Trim
_Type = "date"
dtPicker.Location = New Point(txtValue.Location.X + 2 + txtValue.Width, txtValue.Location.Y)
' The box shows the short-year form of the trimmed date.
txtValue.Text = Util.GetDateLongToShort(m_oldValue)
End If

' Height is the sum of both buttons' bottom edges plus 10.
Me.Height = btnOk.Height + btnOk.Location.Y + btnCancel.Height + btnCancel.Location.Y + 10
txtValue.Select()
End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' Only this path sets ResultText; Cancel leaves it as it was.
        ResultText = txtValue.Text
        Me.Close()
    End Sub

    Private Sub _btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Function _GetType(ByVal dt As DataRow) As String
        Return dt(2).ToString.ToLower()
    End Function

    ''' <summary>
    ''' Writes the marker into column index 5 of the row; the wrappers below each pass one fixed
    ''' placeholder string.
    ''' </summary>
    Private Sub _setType(ByVal dt As DataRow, ByVal type As Object)
        dt(5) = type
    End Sub

    Private Sub _SetTypeList(ByVal dt As DataRow)
        _setType(dt, "список")
    End Sub

    Private Sub _SetTypeInt(ByVal dt As DataRow)
        _setType(dt, "-")
    End Sub

    Private Sub _SetTypeText(ByVal dt As DataRow)
        _setType(dt, "")
    End Sub

    Private Sub _SetTypeDate(ByVal dt As DataRow)
        _setType(dt, "«___» ______________ ______ г.")
    End Sub

    Private Sub _setValue(ByVal value As String)
        _grid.DataRows(m_RowNumber).Cells("value").Value = value
    End Sub

    Private Function _getValue() As String
        Return CType(_grid.DataRows(m_RowNumber).Cells("value").Value, String)
    End Function

    Private Function _getID() As Object
        Return _grid.DataRows(m_RowNumber).Cells("document_id").Value
    End Function

    ''' <summary>
    ''' Logs the message prefixed with datasource.dataname, then warns the user unless under test.
    ''' </summary>
    Private Sub ALERT(ByVal i As String)
        _log.ErrorFormat("{0}.{1} {2}", DataSource, DataName, i)
        If Not IsUnderTesting Then
            OBVEVO.Common.Alert.Warning(Me, i)
        End If
    End Sub

    Private Sub DisplayError(ByVal ex As Exception)
        _log.Error(ex)
        If Not IsUnderTesting Then
            OBVEVO.Common.Alert.ShowErrorBox(ex, Nothing)
        End If
    End Sub

    Private Sub txtValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtValue.TextChanged
        ' Validation runs only in date mode; in every other mode OK stays enabled whatever is
        ' typed.
        If Me.dtPicker.Visible Then
            btnOk.Enabled = IsValid()

        End If
    End Sub


    Private Function IsValid() As Boolean
        ' The validation context reports problems through tipValidation, and Validated tells
        ' whether the box holds an acceptable date.
        Dim vc As New Validation.ValidationContext(Me.tipValidation)

        vc.ValidateDate(Me.txtValue, False)

        Return vc.Validated
    End Function
End Class
