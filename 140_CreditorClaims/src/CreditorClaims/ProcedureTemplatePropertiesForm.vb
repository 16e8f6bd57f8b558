' Adds or edits a procedure template in a dialog. If the constructor gets an empty procedure ID,
' the form is in adding mode. On Load, adding mode creates a fresh dataset with one new row, and
' DisplayValues fills the text boxes from the parent procedure. In edit mode, DisplayValues loads
' the row by ID and fills the text boxes from it. It also lists the enterprises that already have
' procedures of this type, and locks the short name when there are any. The OK button is enabled
' only when both names are filled and the check against the rows in _dtExistend passes. On OK,
' adding clones the parent under the new names, and editing writes the names into the loaded row
' and saves it.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common
Imports System.Windows.Forms

Namespace CreditorClaims
Public Class ProcedureTemplatePropertiesForm

#Region " Поля "

    Private _ProcedureID As Guid
    Private _ParentID As Guid = Guid.Empty
    Private _IsAdding As Boolean
    Private _DS As ProcedureDS
    ''' <summary>
    ''' These are the template rows that the full-name check runs against.
    ''' </summary>
    Private _dtExistend As ProcedureDS.ProcedureDataTable

#End Region

#Region " Конструкторы "

    Public Sub New()
        InitializeComponent()
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Guid.Empty as ProcedureID means a new template, copied from ParentID; dtExistend is read as
    ''' ProcedureDS.Procedure rows.
    ''' </summary>
    Public Sub New(ByVal ProcedureID As Guid, ByVal ParentID As Guid, ByVal dtExistend As DataTable)
        Me.New
        Me._ProcedureID = ProcedureID
        Me._IsAdding = _ProcedureID = Guid.Empty
        Me._ParentID = ParentID
        Me._dtExistend = dtExistend
    End Sub

#End Region

#Region " Загрузка формы "

    Private Sub ProcedureTemplatePropertiesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If _IsAdding Then
                _DS = New ProcedureDS
                Dim dr As ProcedureDS.ProcedureRow = ProcedureBO.NewProcedureRow(_DS)
                _DS.Procedure.AddProcedureRow(dr)
            End If
            DisplayValues()
            btnOk.Enabled = CheckEnabled
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' If loading fails, the error is shown and the form's result becomes Cancel.
            DialogResult = DialogResult.Cancel
        End Try
    End Sub

#Region " Отображение данных на форме "

    Private Sub DisplayValues()
        If _IsAdding Then
            Text = "Свойства шаблона процедуры — Новый шаблон процедуры"
            ' When adding, the name boxes start with the parent's values; Procedure(0) throws if
            ' no row was found for _ParentID.
            Dim dsParent As ProcedureDS = ProcedureBO.GetById(_ParentID, Nothing)
            With dsParent.Procedure(0)
                txtParentName.Text = .name
                txtFullName.Text = .readablename
                txtShortName.Text = .shortname
            End With
        Else
            _DS = ProcedureBO.GetById(_ProcedureID, Nothing)
            Dim dr As ProcedureDS.ProcedureRow = _DS.Procedure(0)
            txtFullName.Text = DBCommon.StringDBValue(dr, "readablename", DBCommon.DBTypeEnum.String)
            txtShortName.Text = DBCommon.StringDBValue(dr, "shortname", DBCommon.DBTypeEnum.String)
            Text = "Свойства шаблона процедуры — " & dr.name
            ' The parent box shows the parent's name, or the template's own name when it has no
            ' parent.
            If Not dr.Isparent_idNull Then
                Dim drParent As ProcedureDS.ProcedureRow = ProcedureBO.GetById(dr.parent_id, Nothing).Procedure(0)
                txtParentName.Text = DBCommon.StringDBValue(drParent, "name", DBCommon.DBTypeEnum.String)
            Else
                txtParentName.Text = DBCommon.StringDBValue(dr, "name", DBCommon.DBTypeEnum.String)
            End If

            Dim dsExisten As ManagerProcedureDS = ManagerProcedureBO.GetByProcedureId(_ProcedureID)
            ' Each manager procedure that uses this template is listed, numbered from 1. For
            ' example, two rows give "1. A" and "2. B", and the short name becomes read-only.
            If dsExisten.ManagerProcedure.Count > 0 Then
                lbShowDeptors.Items.Add("Сокращенное наименование невозможно изменить, т.к. существуют процедуры данного типа по предприятиям:")
                Dim iCount As Integer = 1
                For Each drPrc As ManagerProcedureDS.ManagerProcedureRow In dsExisten.ManagerProcedure
                    lbShowDeptors.Items.Add(iCount & ". " & drPrc.d_name)
                    iCount += 1
                Next
                Me.txtShortName.ReadOnly = True
            End If
        End If
    End Sub

#End Region

#End Region

#Region " Добавление интерфейсной валидации "

    Private Function CheckEnabled() As Boolean
        Dim vce As New ValidationContext(tipValidation)
        ' Both names are required; the full name is also checked by CheckUniquenessFullName.
        vce.ValidateRequired(txtFullName, -1, False)
        vce.ValidateIf(txtFullName, CheckUniquenessFullName, "Шаблон процедуры с таким названием уже существует")
        vce.ValidateRequired(txtShortName, -1, False)
        Return vce.Validated
    End Function

    Private Sub txtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFullName.TextChanged, txtShortName.TextChanged
        btnOk.Enabled = CheckEnabled()
    End Sub

    Private Function CheckUniquenessFullName() As Boolean
        For Each dr As ProcedureDS.ProcedureRow In _dtExistend
            ' The template's own row is skipped, so editing keeps its current name. When adding,
            ' _ProcedureID is empty, so every row is compared. The match is exact and
            ' case-sensitive on the trimmed input.
            If dr.readablename = txtFullName.Text.Trim() AndAlso dr.procedure_id <> _ProcedureID Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " Сохранение значений "

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If _IsAdding Then
            ' Adding clones the parent procedure under the trimmed new names.
            ProcedureBO.Clone(Me._ParentID, txtFullName.Text.Trim(), txtShortName.Text.Trim())
        Else
            ' Editing changes the row loaded in DisplayValues and then saves the whole dataset.
            Dim dr As ProcedureDS.ProcedureRow = _DS.Procedure(0)
            DBCommon.SetDbValue(dr, "readablename", txtFullName.Text.Trim(), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(dr, "shortname", txtShortName.Text.Trim(), DBCommon.DBTypeEnum.String)
            'Сохраняем изменения
            ProcedureBO.Update(_DS)
        End If
    End Sub

#End Region

End Class
End Namespace
