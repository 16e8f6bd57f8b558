Imports OBVEVO.Reports.CS.ReportLib

Public Class ManagerInfoTable

  Private Property _manProcRow As Data.ManagerProcedureDS.ManagerProcedureRow
  Private Property _managerRow As Data.ManagerDS.ManagerRow
  Private Property _procedureRow As Data.ProcedureDS.ProcedureRow
  Private Property _textFont As System.Drawing.Font
  Private Property _dt As DataTable
  Private Property _cellRows As List(Of CellRow)

  ''' <summary>
  ''' Список названий строк в таблице (Первая колонка)
  ''' </summary>
  Private Property _listOfCellRowName As List(Of String)

  ''' <summary>
  ''' Each lookup must return at least one row, and only the first row is used.
  ''' </summary>
  Public Sub New(ByVal manProcId As Guid)
    'Менеджер процедура
    Me._manProcRow = Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)

    'Процедура
    Me._procedureRow = Data.BO.ProcedureBO.GetById(Me._manProcRow.procedure_id).Procedure(0)

    'Менеджер
    Me._managerRow = Data.BO.ManagerBO.GetById(Me._manProcRow.manager_id).Manager(0)
  End Sub

  ''' <summary>
  ''' Rows always follow this order: SRO, insurance, additional insurance, then address. Each call
  ''' builds a new table.
  ''' </summary>
  Public Function GetManagerInfoTable() As DataTable
    Me._textFont = New System.Drawing.Font("Times New Roman", 10)
    Me._dt = New DataTable()
    Me._dt.Columns = 2
    'Наименование саморегулируемой организации арбитражных управляющих, членом которой является арбитражный управляющий
    Me.AddRow(ManagerInfoTitle.SRO_NAME, Me._managerRow.memberof)
    'Номер и дата регистрации в едином государственном реестре саморегулируемых организаций арбитражных управляющих
    Me.AddRow(ManagerInfoTitle.SRO_NUMBER, Me._managerRow.member_no)
    'Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего
    'Номер договора страхования, дата его заключения и срок действия
    Me.InsuranceInfo()
    ' Additional insurance rows are left out for individual-debtor procedures.
    If Not Me.ProcedureForPhysical Then
      'Наименование страховой организации, с которой заключен договор о дополнительном страховании ответственности арбитражного управляющего на случай причинения убытков
      Me.AddRow(ManagerInfoTitle.INSURANCE_DOP_NAME, Me.EmptyNameString(Me._manProcRow.ensurence_dop_name))
      'Номер договора дополнительного страхования, дата его заключения и срок действия
      Me.AddRow(ManagerInfoTitle.INSURANCE_DOP_NUMBER, Me.EmptyNameString(Me._manProcRow.ensurence_dop_number))
    End If
    'Адрес для направления корреспонденции арбитражному управляющему
    Me.AddRow(ManagerInfoTitle.MANAGER_ADDRESS, Me.EmptyNameString(Me._managerRow.c_address))
    Return Me._dt
  End Function

  ''' <summary>
  ''' For a custom procedure, the individual-debtor type is decided by its parent_id. Otherwise it
  ''' is decided by its own procedure_id.
  ''' </summary>
  Public Function ProcedureForPhysical() As Boolean
    If Me._procedureRow.custom Then
      Return Me._procedureRow.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.DebtRestructuring) OrElse Me._procedureRow.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.PropertyRealization)
    Else
      Return Me._procedureRow.procedure_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.DebtRestructuring) OrElse Me._procedureRow.procedure_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.PropertyRealization)
    End If
  End Function

  ''' <summary>
  ''' Each row is a fresh two-cell list with the label first and the value second. The value cell
  ''' is aligned middle-left.
  ''' </summary>
  Private Sub AddRow(name As String, value As String)
    Me._cellRows = New List(Of CellRow)
    Me._cellRows.Add(New CellRow(name, Me._textFont))
    Me._cellRows.Add(New CellRow(value, Me._textFont, , , System.Drawing.ContentAlignment.MiddleLeft))
    Me._dt.Rows.Add(Me._cellRows)
  End Sub

  Private Sub InsuranceInfo()
    Dim insuranceJson As String = Data.DBCommon.StringDBValue(Me._managerRow, "insurance_json")
    ' Despite the names, procterminationDate holds the procedure start and procActivationDate
    ' holds the procedure finish. Together they bound the period checked against each policy.
    Dim procterminationDate As DateTime = Data.DBCommon.DateDBValue(Me._manProcRow, "procedure_start")
    Dim procResolutionStart As DateTime = Data.DBCommon.DateDBValue(Me._manProcRow, "proc_start_resolute")
    Dim procActivationDate As DateTime = Data.DBCommon.DateDBValue(Me._manProcRow, "procedure_finish")
    Dim procContinueDate As DateTime = Data.DBCommon.DateDBValue(Me._manProcRow, "procedure_continue")
    Dim insuranceInfo As String = "{0}, действителен с {1} г. по {2} г."
    Dim NoInsuranceNameOrNUmber As Boolean = True
    If Not String.IsNullOrEmpty(insuranceJson) Then
      ' A set resolution start date replaces the procedure start as the lower bound.
      If procResolutionStart <> DateTime.MinValue Then
        procterminationDate = procResolutionStart
      End If
      ' A continuation date later than the finish extends the upper bound.
      If procContinueDate > procActivationDate Then
        procActivationDate = procContinueDate
      End If
      ' Keeps policies whose term overlaps the procedure period: a policy must start on or
      ' before procActivationDate and end on or after procterminationDate. Rows come out ordered
      ' by end date, then start date.
      Dim manInsuranceList = Domain.Manager.DataInsurance.GetList(insuranceJson).Where(Function(i) i.StartDate <= procActivationDate And i.EndDate >= procterminationDate And i.EndDate <> Nothing And i.StartDate <> Nothing).OrderBy(Function(i) i.EndDate).ThenBy(Function(i) i.StartDate).ToList
      ' Policies with an unset start or end date are listed on every report, regardless of the
      ' period. They show the bare number with no validity dates and follow the dated ones.
      Dim manInsKeysActive = Domain.Manager.DataInsurance.GetList(insuranceJson).Where(Function(i) i.EndDate = Nothing Or i.StartDate = Nothing).ToList
      If manInsuranceList.Count > 0 Then
        For Each insurance In manInsuranceList
          If procActivationDate >= insurance.StartDate And procterminationDate <= insurance.EndDate Then
            'Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего
            Me.AddRow(ManagerInfoTitle.INSURANCE_NAME, insurance.Name)
            'Номер договора страхования, дата его заключения и срок действия
            Me.AddRow(ManagerInfoTitle.INSURANCE_NUMBER, String.Format(insuranceInfo, insurance.Number, insurance.StartDate.ToString("dd.MM.yyyy"), insurance.EndDate.ToString("dd.MM.yyyy")))
            NoInsuranceNameOrNUmber = False
          End If
        Next
      End If
      If manInsKeysActive.Count > 0 Then
        For Each insurance In manInsKeysActive
          'Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего
          Me.AddRow(ManagerInfoTitle.INSURANCE_NAME, insurance.Name)
          'Номер договора страхования, дата его заключения и срок действия
          Me.AddRow(ManagerInfoTitle.INSURANCE_NUMBER, insurance.Number)
          NoInsuranceNameOrNUmber = False
        Next
      End If
    Else
      ' Without insurance JSON, the single name and number fields on the manager row are used
      ' instead.
      Dim ensurenceName As String = Data.DBCommon.StringDBValue(Me._managerRow, "ensurence_name")
      Dim ensurenceNumber As String = Data.DBCommon.StringDBValue(Me._managerRow, "ensurence_number")
      ' If both of those fields are empty, no insurance rows are written at all, not even
      ' placeholders.
      If String.IsNullOrEmpty(ensurenceName) And String.IsNullOrEmpty(ensurenceNumber) Then
        Exit Sub
      End If
      'Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего
      Me.AddRow(ManagerInfoTitle.INSURANCE_NAME, Me.EmptyNameString(ensurenceName))
      'Номер договора страхования, дата его заключения и срок действия
      Me.AddRow(ManagerInfoTitle.INSURANCE_NUMBER, Me.EmptyNameString(ensurenceNumber))
      ' Leaving here skips the placeholder block below, which only applies when JSON exists.
      Exit Sub
    End If
    ' Placeholders are written only when JSON exists but no policy matched and none lacked
    ' dates.
    If NoInsuranceNameOrNUmber Then
      'Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего
      Me.AddRow(ManagerInfoTitle.INSURANCE_NAME, "________")
      'Номер договора страхования, дата его заключения и срок действия
      Me.AddRow(ManagerInfoTitle.INSURANCE_NUMBER, "________")
    End If
  End Sub

  ''' <summary>
  ''' Null or empty text becomes a blank line to fill in by hand. Whitespace-only text is kept as
  ''' it is.
  ''' </summary>
  Private Function EmptyNameString(text As String) As String
    Dim result As String
    If String.IsNullOrEmpty(text) Then
      result = "________"
    Else
      result = text
    End If
    Return result
  End Function
End Class

Public NotInheritable Class ManagerInfoTitle
  Public Const SRO_NAME As String = "Наименование саморегулируемой организации арбитражных управляющих, членом которой является арбитражный управляющий"
  Public Const SRO_NUMBER As String = "Номер и дата регистрации в едином государственном реестре саморегулируемых организаций арбитражных управляющих"
  Public Const INSURANCE_NAME As String = "Наименование страховой организации, с которой заключен договор о страховании ответственности арбитражного управляющего"
  Public Const INSURANCE_NUMBER As String = "Номер договора страхования, дата его заключения и срок действия"
  Public Const INSURANCE_DOP_NAME As String = "Наименование страховой организации, с которой заключен договор о дополнительном страховании ответственности арбитражного управляющего на случай причинения убытков"
  Public Const INSURANCE_DOP_NUMBER As String = "Номер договора дополнительного страхования, дата его заключения и срок действия"
  Public Const MANAGER_ADDRESS As String = "Адрес для направления корреспонденции арбитражному управляющему"
End Class
