' Turns rows of the manager procedure list view into selectable items, and defines marker items
' for the same list. ProcedureItem's constructor copies the row's columns into fields, replacing
' null optional columns with empty strings, and then builds Description from them. Title is built
' lazily on first read and cached. IsOrganization compares the stored procedure id with three
' procedure types to decide whether Description shows ОГРН or СНИЛС. The marker classes are built
' without a row, and the ProcedureItem-based ones keep default field values.
Imports ama.amc
Imports AMA.Interfaces
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.viewManagerProcedureListDS
Imports OBVEVO.Common
Imports OBVEVO.Common.CS

Namespace OBVEVO.UI
    Public Class ProcedureItem
        Inherits BaseProcedureItem

        Private _debtorName As String
        Private _firstname As String
        Private _lastname As String
        Private _middlename As String
        Private _shortDebtorName As String
        Private _procTpl As String
        Private _isClosed As Boolean
        Private _verdictId As String
        Private _isCurrent As Boolean

        ''' <summary>
        ''' Cache for Title. It is filled on first read and never cleared, so later changes to the
        ''' name fields do not reach it.
        ''' </summary>
        Private _title As String

        Public Overridable ReadOnly Property DebtorName() As String
            Get
                Return _debtorName
            End Get
        End Property

        Public Overridable ReadOnly Property Firstname() As String
            Get
                Return _firstname
            End Get
        End Property

        Public Overridable ReadOnly Property Lastname() As String
            Get
                Return _lastname
            End Get
        End Property

        Public Overridable ReadOnly Property Middlename() As String
            Get
                Return _middlename
            End Get
        End Property

        Public Overridable ReadOnly Property ShortDebtorName() As String
            Get
                Return _shortDebtorName
            End Get
        End Property

        ''' <summary>
        ''' Получение типа процедуры
        ''' </summary>
        Public ReadOnly Property ProcedureTpl() As String
            Get
                Return _procTpl
            End Get
        End Property

        ''' <summary>
        ''' Получение статуса закрытия процедуры
        ''' </summary>
        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return _isClosed
            End Get
        End Property

        ''' <summary>
        ''' Получение номера дела
        ''' </summary>
        Public ReadOnly Property VerdictId() As String
            Get
                Return _verdictId
            End Get
        End Property

        ''' <summary>
        ''' Получение статуса текущей процедуры
        ''' </summary>
        Public ReadOnly Property IsCurrent() As Boolean
            Get
                Return _isCurrent
            End Get
        End Property

        ''' <summary>
        ''' Наименование строки выбора
        ''' </summary>
        Public Overrides ReadOnly Property Title As String
            Get
                ' The first rule that fits wins: short name with type when a short name exists;
                ' else the full name alone when the type is empty; else the full name with type.
                ' Example: short name "Alpha" with type "T" gives "Alpha, T". For a
                ' SelectProcedureItem both strings are Nothing, so the result is its overridden
                ' DebtorName.
                If String.IsNullOrEmpty(_title) Then
                    If Not String.IsNullOrEmpty(_shortDebtorName) Then
                        _title = String.Format("{0}, {1}", ShortDebtorName, ProcedureTpl)
                    ElseIf String.IsNullOrEmpty(ProcedureTpl) Then
                        _title = DebtorName
                    Else
                        _title = String.Format("{0}, {1}", DebtorName, ProcedureTpl)
                    End If
                End If
                Return _title
            End Get
        End Property

        Private _row As ViewManagerProcedureListRow

        Public ReadOnly Property Row As ViewManagerProcedureListRow
            Get
                Return _row
            End Get
        End Property

        Private _deptorId As Guid
        Private _procedureID As Guid
        Private _managerId As Guid

        Private _inn As String
        Private _ogrn As String
        Private _snils As String
        Private _formattedSnils As String
        Private _region As String
        Private _city As String
        Private _description As String

        ''' <summary>
        ''' Код должника
        ''' </summary>
        Public ReadOnly Property DeptorId As Guid
            Get
                Return _deptorId
            End Get
        End Property

        Public ReadOnly Property ProcedureID As Guid
            Get
                Return _procedureID
            End Get
        End Property

        Public ReadOnly Property ManagerID As Guid
            Get
                Return _managerId
            End Get
        End Property

        ''' <summary>
        ''' ИНН
        ''' </summary>
        Public ReadOnly Property Inn As String
            Get
                Return _inn
            End Get
        End Property

        ''' <summary>
        ''' ОГРН
        ''' </summary>
        Public ReadOnly Property Ogrn As String
            Get
                Return _ogrn
            End Get
        End Property

        ''' <summary>
        ''' СНИЛС
        ''' </summary>
        Public ReadOnly Property Snils As String
            Get
                Return _snils
            End Get
        End Property

        ''' <summary>
        ''' Форматированный СНИЛС
        ''' </summary>
        Public ReadOnly Property FormattedSnils As String
            Get
                Return _formattedSnils
            End Get
        End Property

        ''' <summary>
        ''' Регион
        ''' </summary>
        Public ReadOnly Property Region As String
            Get
                Return _region
            End Get
        End Property

        ''' <summary>
        ''' Город
        ''' </summary>
        Public ReadOnly Property City As String
            Get
                Return _city
            End Get
        End Property

        ''' <summary>
        ''' Является организациией
        ''' </summary>
        Public ReadOnly Property IsOrganization As Boolean
            Get
                ' True unless the stored procedure id equals the id of DebtRestructuring,
                ' DeceasedDebtor or PropertyRealization.
                Return _procedureID <> GetGuid(ManagerProcedureType.DebtRestructuring) AndAlso _procedureID <> GetGuid(ManagerProcedureType.DeceasedDebtor) AndAlso _procedureID <> GetGuid(ManagerProcedureType.PropertyRealization)
            End Get
        End Property

        ''' <summary>
        ''' Сформированное описание
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property

        ''' <summary>
        ''' Builds the text stored in Description from properties the constructor fills, so it must
        ''' run after those fields are set. A missing ИНН, ОГРН or СНИЛС is shown as "???". Region
        ''' wins over city, and neither is added when both are empty. Example: type "T", verdict "
        ''' A1 ", empty ИНН, organization with ОГРН "123" and region "R" gives "T № A1, ИНН: ???,
        ''' ОГРН: 123, R".
        ''' </summary>
        Private Function GetDescription() As String
            Dim emptyStr As String = "???"

            Dim sb As New System.Text.StringBuilder

            sb.Append(ProcedureTpl)


            Dim inn As String = Me.Inn
            ' Trim is called directly, so VerdictId must not be Nothing here.
            Dim vId As String = Me.VerdictId.Trim

            If String.IsNullOrEmpty(inn) Then
                inn = emptyStr
            End If

            sb.Append(" ")
            sb.AppendFormat("№ {0}, ИНН: {1}", vId, inn)

            If Me.IsOrganization Then
                Dim ogrn As String = Me.Ogrn

                If String.IsNullOrEmpty(ogrn) Then
                    ogrn = emptyStr
                End If

                sb.Append(", ")
                sb.AppendFormat("ОГРН: {0}", ogrn)
            Else
                Dim snils As String = Me.Snils
                If String.IsNullOrEmpty(snils) Then
                    snils = emptyStr
                Else
                    ' Snils already holds the cleared form made in the constructor; it is
                    ' formatted again only for this text.
                    snils = StringUtils.FormatSnils(snils)
                End If

                sb.Append(", ")
                sb.AppendFormat("СНИЛС: {0}", snils)
            End If

            If Not String.IsNullOrEmpty(Me.Region) Then

                sb.Append(", ")
                sb.Append(Me.Region)
            ElseIf Not String.IsNullOrEmpty(Me.City) Then
                sb.Append(", ")
                sb.Append(Me.City)
            End If

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Leaves every field at its default; the marker subclasses below use it.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' isCurrentItem becomes IsCurrent, and the row supplies everything else. Id gets the
        ''' manager procedure id, while ProcedureID gets the id that IsOrganization compares with
        ''' procedure type ids.
        ''' </summary>
        Public Sub New(ByVal procedureRow As ViewManagerProcedureListRow, ByVal isCurrentItem As Boolean)
            _row = procedureRow

            Id = procedureRow.manproc_id
            _debtorName = procedureRow.d_name
            _procTpl = procedureRow.procedure_type_name
            _isClosed = procedureRow.closed
            _verdictId = procedureRow.verdict_def_id
            _isCurrent = isCurrentItem

            _deptorId = procedureRow.deptor_id
            _procedureID = procedureRow.procedure_id
            _managerId = procedureRow.manager_id

            ' inn, verdict_def_id, city and region1 are read without null checks. On a typed
            ' DataSet row a null in those columns raises an exception, so the view must supply
            ' them.
            _inn = procedureRow.inn

            _ogrn = String.Empty
            If Not procedureRow.IsogrnNull Then
                _ogrn = procedureRow.ogrn
            End If

            _snils = String.Empty
            _formattedSnils = String.Empty
            ' Snils keeps the cleared form for the description and FormattedSnils keeps the
            ' display form; both stay empty when the column is null.
            If Not procedureRow.IssnilsNull Then
                _snils = StringUtils.ClearSnilsFormat(procedureRow.snils)
                _formattedSnils = StringUtils.FormatSnils(procedureRow.snils)
            End If

            ' Dots are trimmed from both ends only, so "Region." becomes "Region" while inner dots
            ' stay.
            _region = procedureRow.region1.Trim(New Char() {"."})
            _city = procedureRow.city

            ' Must follow the assignments above, which GetDescription reads; it does not use the
            ' name fields set below.
            _description = GetDescription()

            ' Title checks this field; an empty short name makes Title fall back to the full name.
            _shortDebtorName = String.Empty
            If Not procedureRow.Isd_shortnameNull() Then
                _shortDebtorName = procedureRow.d_shortname
            End If

            _lastname = String.Empty
            _firstname = String.Empty
            _middlename = String.Empty
            If Not procedureRow.Isd_lastnameNull() Then
                _lastname = procedureRow.d_lastname
            End If
            If Not procedureRow.Isd_firstnameNull() Then
                _firstname = procedureRow.d_firstname
            End If
            If Not procedureRow.Isd_middlenameNull() Then
                _middlename = procedureRow.d_middlename
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Row-less item whose DebtorName is a fixed prompt, which Title returns as the text shown for
    ''' this item.
    ''' </summary>
    Public Class SelectProcedureItem
        Inherits ProcedureItem

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property DebtorName() As String
            Get
                Return "Выберите процедуру"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Derives from BaseProcedureItem rather than ProcedureItem, so it carries no debtor fields;
    ''' its Title is the TitleCreateProc value.
    ''' </summary>
    Public Class CreateProcedureItem
        Inherits BaseProcedureItem

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property Title As String
            Get
                Return TitleCreateProc
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Row-less item with default fields; its type is what sets it apart from real procedures.
    ''' </summary>
    Public Class SearchEmptyProcedureItem
        Inherits ProcedureItem

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Like SearchEmptyProcedureItem, a row-less item told apart by its type.
    ''' </summary>
    Public Class AllProceduresIsClosedItem
        Inherits ProcedureItem

        Public Sub New()
        End Sub
    End Class
End Namespace
