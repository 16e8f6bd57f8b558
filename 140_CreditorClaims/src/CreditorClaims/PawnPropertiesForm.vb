' Edit form for one pledged-property (pawn) record of a creditor claim. It works both for a new
' record, when no pawn id is given, and for an existing one. On load it reads the claim and the
' pawn row into datasets and fills the text boxes. Each edit re-runs validation to enable the OK
' button. The archive checkbox switches the form to recording a change: the current number line
' stays read-only, and the record is saved under the next number line with a "№N; " tag in the
' note. OK checks for duplicate numbers and out-of-order dates, copies the fields back into the
' row, and calls Create or Update.
Imports System.Text.RegularExpressions
Imports OBVEVO.Data
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Data.BO

Imports OBVEVO.Common
Imports log4net

Namespace CreditorClaims
Partial Public Class PawnPropertiesForm
    Private Shared log As ILog = LogManager.GetLogger(GetType(PawnPropertiesForm))

    Public Sub New()

        ' Вызов, необходимый для дизайнера форм.
        InitializeComponent()

        ' Text is the caption set by InitializeComponent, so this must run after it.
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    Private idPawn As System.Guid = System.Guid.Empty
    Private idClaim As System.Guid = System.Guid.Empty

    Public Sub New(ByVal pawnId As System.Guid, ByVal claimId As System.Guid)
        ' Chaining to the parameterless constructor runs designer initialization and the screen
        ' report before the ids are stored.
        Me.New()

        idPawn = pawnId
        idClaim = claimId
    End Sub


    Public ReadOnly Property IsNew() As Boolean
        Get
            ' A form built with the parameterless constructor leaves idPawn empty, so it is always
            ' treated as new.
            Return idPawn = Guid.Empty
        End Get
    End Property

    Private claimRow As CreditorClaimRow
    ''' <summary>
    ''' pawnData is the copy edited by the form; originalPawnData is loaded separately and left
    ''' untouched, so Update receives the values from before editing.
    ''' </summary>
    Private pawnData As CreditorRegistryDS = New CreditorRegistryDS
    Private originalPawnData As CreditorRegistryDS = New CreditorRegistryDS
    Private isArchive As Boolean = False
    ''' <summary>
    ''' MaxValue means no upper date limit; it changes only when an archive record is shown and its
    ''' root has a date.
    ''' </summary>
    Private rootDateIn As DateTime = DateTime.MaxValue

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If loading or showing fails, the error is shown and the form closes instead of opening
        ' half-filled.
        Cursor = Cursors.WaitCursor
        Try
            LoadObject()
            ShowObject()
            btnOk.Enabled = ValidateForm()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Close()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    '*** Загрузка объекта
    Private Sub LoadObject()
        Dim ds As CreditorRegistryDS = New CreditorRegistryDS
        ' claimRow stays Nothing when the claim is not found; ValidateForm checks for this.
        CreditorClaimBO.GetById(idClaim, ds, Nothing)
        If ds.CreditorClaim.Count > 0 Then
            claimRow = ds.CreditorClaim(0)
        End If

        If IsNew Then
            Dim newRow As CreditorRegistryDS.CreditorClaimPawnRow = CreditorClaimPawnBO.NewCreditorClaimPawnRow(pawnData)
            ' A result of zero or less leaves number_line as NewCreditorClaimPawnRow set it.
            Dim ln As Long = CreditorClaimPawnBO.GetNextNumberLine(idClaim, Nothing)
            If ln > 0 Then
                newRow.number_line = ln
            End If
            newRow.claim_id = idClaim
            newRow.date_in = DateTime.Now
            pawnData.CreditorClaimPawn.AddCreditorClaimPawnRow(newRow)
        Else
            CreditorClaimPawnBO.GetById(idPawn, pawnData, Nothing)
            CreditorClaimPawnBO.GetById(idPawn, originalPawnData, Nothing)
        End If
    End Sub

    '*** Окно в режиме просмотра объекта
    Private Sub ShowObject()
        ' Assumes LoadObject put at least one pawn row in pawnData; otherwise the index throws and
        ' Form_Load closes the form.
        Dim row As CreditorRegistryDS.CreditorClaimPawnRow = pawnData.CreditorClaimPawn(0)

        ' Called directly so the dependent controls match the unchecked checkbox state before the
        ' fields are filled; it reads the pawn row, so LoadObject must have run.
        chkCreateArch_CheckedChanged(Nothing, Nothing)

        Dim pawnTable As CreditorRegistryDS.CreditorClaimPawnDataTable = pawnData.CreditorClaimPawn
        ' A record is the root (current) entry only when root_id is set and points to itself; any
        ' other existing record is treated as an archive entry.
        Dim Root As Boolean = (Not row.Isroot_idNull() AndAlso row.pawn_id = row.root_id)

        chkCreateArch.Visible = If(IsNew, False, Root)

        txtNumberLine.Text = DBCommon.StringDBValue(row, "number_line", DBCommon.DBTypeEnum.Integer)
        If IsNew Then
            txtDateIn.Text = Util.GetDate(Date.Now, Util.DateFormat.ShortDate)
            txtSum.Text = Util.FormatCurrency(0)
        Else
            If Not Root Then
                Text += " (архивная запись — отметка о внесении изменений)"
                isArchive = True
                ' The archive entry's date may not exceed its root's date; ValidateForm enforces
                ' this.
                rootDateIn = GetDateIn(row.root_id)
            End If
            txtDateIn.Text = DBCommon.StringDBValue(row, "date_in", DBCommon.DBTypeEnum.DateTime)
            txtContract.Text = DBCommon.StringDBValue(row, "contract", DBCommon.DBTypeEnum.String)
            txtSum.Text = DBCommon.StringDBValue(row, "pawn_sum", DBCommon.DBTypeEnum.Currency)
            txtNote.Text = DBCommon.StringDBValue(row, "note", DBCommon.DBTypeEnum.String)
        End If

    End Sub

    Private Function GetDateIn(ByVal rootId As Guid) As DateTime
        Dim ds As CreditorRegistryDS = New CreditorRegistryDS
        CreditorClaimPawnBO.GetById(rootId, ds, Nothing)
        ' Returns MaxValue for a root without a date, which leaves the date check unbounded.
        If ds.CreditorClaimPawn(0).Isdate_inNull() Then
            GetDateIn = DateTime.MaxValue
        Else
            GetDateIn = ds.CreditorClaimPawn(0).date_in
        End If
    End Function

    '*** Валидация формы
    Private Function ValidateForm() As Boolean
        Dim valid As Validation.ValidationContext = New Validation.ValidationContext(tipValidation)

        valid.ValidateDate(txtDateIn, False)
        valid.ValidateRequired(txtDateIn, -1, False)

        If isArchive Then
            valid.ValidateDateMax(txtDateIn, rootDateIn, String.Format("Дата внесения в реестр не может быть больше даты внесения в реестр итоговой записи о залоговом имуществе ({0}).", rootDateIn.ToShortDateString()))
        End If

        valid.ValidateRequired(txtContract, -1, False)

        valid.ValidateRequired(txtSum, -1, False)
        ' The sum must be at least 0.01, so zero, the value shown for a new record, keeps OK
        ' disabled.
        valid.ValidateCurrency(txtSum, 0.01, Double.MaxValue)

        valid.ValidateInteger(txtNumberLine, Integer.MinValue, Integer.MaxValue)

        ' Reset to valid first so that, when the field is disabled, an error mark from an earlier
        ' pass is not left on it.
        valid.MarkValid(txtNumberLineNext)
        If txtNumberLineNext.Enabled Then
            valid.ValidateInteger(txtNumberLineNext, Integer.MinValue, Integer.MaxValue)
        End If

        ' When the claim has include set, the number lines become required.
        If claimRow IsNot Nothing AndAlso claimRow.include Then
            valid.ValidateRequired(txtNumberLine, -1, False)
            If txtNumberLineNext.Enabled Then
                valid.ValidateRequired(txtNumberLineNext, -1, False)
            End If
        End If

        Return (valid.Validated)

    End Function

    '*** Обработка изменений во всех текстовых полях
    Private Sub Form_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtDateIn.TextChanged, txtNumberLineNext.TextChanged, _
        txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged,
        txtContract.TextChanged, txtSum.TextChanged
        ' Validation errors are only logged here, because this runs on every keystroke;
        ' ReadOnlyChanged is handled too, since toggling the archive mode changes what is valid.
        Try
            btnOk.Enabled = ValidateForm()
        Catch ex As Exception
            log.ErrorFormat("Ошибка при валидации сведений о залоге: {0}", ex)
        End Try
    End Sub

    '*** Обработка клика по "Сохранять запись об изменении"
    Private Sub chkCreateArch_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCreateArch.CheckedChanged
        lblNumberLineNext.Enabled = chkCreateArch.Checked
        txtNumberLineNext.Enabled = chkCreateArch.Checked
        ' In archive mode the existing number is frozen and restored from the row; the new number
        ' goes into txtNumberLineNext.
        txtNumberLine.ReadOnly = chkCreateArch.Checked
        Dim pawnRow As CreditorRegistryDS.CreditorClaimPawnRow = pawnData.CreditorClaimPawn(0)

        If chkCreateArch.Checked Then
            ' A change record defaults to today's date; unchecking restores the stored date.
            txtDateIn.Text = DateTime.Now.ToShortDateString()
            Dim nextn As Int64 = CreditorClaimPawnBO.GetNextNumberLine(idClaim, Nothing)
            If nextn > 0 Then
                txtNumberLineNext.Text = nextn.ToString()
            End If
            txtNumberLine.Text = DBCommon.StringDBValue(pawnRow, "number_line", DBCommon.DBTypeEnum.Integer)
        Else
            txtDateIn.Text = DBCommon.StringDBValue(pawnRow, "date_in", DBCommon.DBTypeEnum.DateTime)
            txtNumberLineNext.Clear()
        End If
    End Sub

    '*** Обработка изменений номера следующей записи (для создания метки)
    Private Sub txtNumberLineNext_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumberLineNext.TextChanged
        ' Fills the note only when it is empty or ends in an auto tag like "№15; ", so text typed
        ' by the user is kept. Changing the next number to 16 gives "№16; ". A non-numeric value
        ' removes the tag.
        If txtNote.Text.Trim.Length = 0 OrElse Regex.IsMatch(txtNote.Text, "№\d+;\s*$") Then
            Dim nextN As Int64
            ' A note of only whitespace counts as empty and is replaced, not kept.
            Dim userText As String = If(txtNote.Text.Trim.Length = 0, String.Empty, Regex.Replace(txtNote.Text, "№\d+;\s*$", ""))
            If Int64.TryParse(txtNumberLineNext.Text, nextN) Then
                txtNote.Text = userText & String.Format("№{0}; ", nextN)
            Else
                txtNote.Text = userText
            End If
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Dim pawnRow As CreditorRegistryDS.CreditorClaimPawnRow = pawnData.CreditorClaimPawn(0)

            '*** Проверка номера записи на повторение
            If IsNew OrElse pawnRow.root_id = pawnRow.pawn_id Then
                If txtNumberLine.Text.Length > 0 AndAlso Not chkCreateArch.Checked Then
                    Dim ds As CreditorRegistryDS = New CreditorRegistryDS
                    CreditorClaimPawnBO.GetListByQueue(idClaim, ds, Nothing)
                    ' Single quotes are doubled for the DataTable.Select filter, and the row
                    ' itself is excluded by pawn_id so it does not match its own number.
                    If ds.CreditorClaimPawn.Select(String.Format("number_line='{0}' AND pawn_id<>'{1}'", txtNumberLine.Text.Replace("'", "''"), pawnRow.pawn_id)).LongLength > 0 Then
                        If Not Alert.OkCancel(Me, "В очереди уже существует залоговое требование с таким номером записи" &
                                              vbCrLf & "Продолжить создание?") Then
                            ' Setting DialogResult to None keeps the form open when the user
                            ' cancels.
                            Me.DialogResult = Windows.Forms.DialogResult.None
                            Return
                        End If
                    End If
                End If
            End If

            If txtDateIn.Text.Length > 0 Then
                Dim errMessage As String = String.Empty

                ' The date is compared with the neighbouring records' dates. A violation only
                ' warns, and the user may still save.
                Dim prevDate As DateTime = CreditorClaimPawnBO.GetPrevDate(pawnRow, chkCreateArch.Checked)
                Dim nextDate As DateTime = CreditorClaimPawnBO.GetNextDate(pawnRow)

                ' CDate parses the text with the current culture, the same way the date validator
                ' accepted it.
                If DateTime.Compare(prevDate, CDate(txtDateIn.Text)) > 0 Then
                    errMessage &= "Дата внесения меньше чем дата внесения предыдущей архивной записи" & vbCrLf
                End If
                If DateTime.Compare(nextDate, CDate(txtDateIn.Text)) < 0 Then
                    errMessage &= "Дата внесения больше чем дата внесения следующей записи" & vbCrLf
                End If
                If errMessage.Length > 0 Then
                    If Not Alert.OkCancel(Me, errMessage &
                                          "Продолжить создание?") Then
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Return
                    End If
                End If
            End If

            Dim pawnTable As CreditorRegistryDS.CreditorClaimPawnDataTable = pawnData.CreditorClaimPawn
            ' The enabled next-number box means archive mode, so the saved row takes the new
            ' number. For example, with 15 shown and 16 as next, the row is saved with 16.
            If txtNumberLineNext.Enabled Then
                DBCommon.SetDbValue(pawnRow, "number_line", txtNumberLineNext.Text, DBCommon.DBTypeEnum.Integer)
            Else
                DBCommon.SetDbValue(pawnRow, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.Integer)
            End If
            DBCommon.SetDbValue(pawnRow, "date_in", txtDateIn.Text, DBCommon.DBTypeEnum.DateTime)
            DBCommon.SetDbValue(pawnRow, "pawn_sum", txtSum.Text, DBCommon.DBTypeEnum.Currency)
            DBCommon.SetDbValue(pawnRow, "contract", txtContract.Text, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(pawnRow, "note", txtNote.Text, DBCommon.DBTypeEnum.String)

            If IsNew Then
                CreditorClaimPawnBO.Create(pawnData)
            Else
                ' The checkbox state tells Update whether a change record is being made, alongside
                ' the unchanged original row.
                CreditorClaimPawnBO.Update(pawnRow, originalPawnData.CreditorClaimPawn(0), chkCreateArch.Checked, pawnData)
            End If

        Catch ex As Exception
            ' Any save failure keeps the form open with the entered values after showing the
            ' error.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
