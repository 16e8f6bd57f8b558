' Builds the items shown in a procedure picker from rows of the manager procedure list view.
' ProcedureItem copies the row fields once in its constructor, turns null OGRN, SNILS and name
' parts into empty strings, and precomputes a one-line description. Its title is built lazily on
' first read and then cached. The subclasses are placeholders made with the empty constructor:
' SelectProcedureItem overrides DebtorName with a prompt, CreateProcedureItem takes its title from
' TitleCreateProc, and the other two carry no data.
Imports OBVEVO.Common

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
        Private _title As String
        ''' <summary>
        ''' The source row is kept so callers can reach columns that are not copied into fields.
        ''' </summary>
        Private _row As Data.viewManagerProcedureListDS.ViewManagerProcedureListRow
        Private _deptorId As Guid
        Private _procedureID As Guid
        Private _managerId As Guid
        Private _inn As String
        Private _ogrn As String
        Private _snils As String
        ''' <summary>
        ''' _snils holds the SNILS with its formatting removed and _formattedSnils holds the display
        ''' form; both are empty when the row has no SNILS.
        ''' </summary>
        Private _formattedSnils As String
        Private _region As String
        Private _city As String
        Private _description As String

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

        Public ReadOnly Property ProcedureTpl() As String
            Get
                Return _procTpl
            End Get
        End Property

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return _isClosed
            End Get
        End Property

        Public ReadOnly Property VerdictId() As String
            Get
                Return _verdictId
            End Get
        End Property

        Public ReadOnly Property IsCurrent() As Boolean
            Get
                Return _isCurrent
            End Get
        End Property

        ''' <summary>
        ''' Computed once and cached in _title. The short debtor name is used when it is present,
        ''' otherwise DebtorName, which subclasses may override. For SelectProcedureItem every field
        ''' is empty, so the title becomes the prompt followed by ", " and nothing after it. The
        ''' comma is always there, so the cached value is never empty and is never rebuilt.
        ''' </summary>
        Public Overrides ReadOnly Property Title() As String
            Get
                If String.IsNullOrEmpty(_title) Then
                    If Not String.IsNullOrEmpty(_shortDebtorName) Then
                        _title = String.Format("{0}, {1}", ShortDebtorName, ProcedureTpl)
                    Else
                        _title = String.Format("{0}, {1}", DebtorName, ProcedureTpl)
                    End If
                End If

                Return _title
            End Get
        End Property

        Public ReadOnly Property Row() As Data.viewManagerProcedureListDS.ViewManagerProcedureListRow
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property DeptorId() As Guid
            Get
                Return _deptorId
            End Get
        End Property

        Public ReadOnly Property ProcedureID() As Guid
            Get
                Return _procedureID
            End Get
        End Property

        Public ReadOnly Property ManagerID() As Guid
            Get
                Return _managerId
            End Get
        End Property

        Public ReadOnly Property Inn() As String
            Get
                Return _inn
            End Get
        End Property

        Public ReadOnly Property Ogrn() As String
            Get
                Return _ogrn
            End Get
        End Property

        Public ReadOnly Property Snils() As String
            Get
                Return _snils
            End Get
        End Property

        Public ReadOnly Property FormattedSnils() As String
            Get
                Return _formattedSnils
            End Get
        End Property

        Public ReadOnly Property Region() As String
            Get
                Return _region
            End Get
        End Property

        Public ReadOnly Property City() As String
            Get
                Return _city
            End Get
        End Property

        ''' <summary>
        ''' True unless the procedure type key matches debt restructuring, deceased debtor or
        ''' property realisation. GetDescription uses it to choose between OGRN and SNILS.
        ''' </summary>
        Public ReadOnly Property IsOrganization() As Boolean
            Get
                Return _procedureID <> Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.DebtRestructuring) AndAlso
                       _procedureID <> Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.DeceasedDebtor) AndAlso
                       _procedureID <> Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.PropertyRealization)
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return _description
            End Get
        End Property


        ''' <summary>
        ''' Must run after the constructor has filled the type name, verdict, INN, OGRN, SNILS,
        ''' procedure key, region and city, because it reads them through the properties. Example:
        ''' type "T", verdict " 12 ", empty INN, a non-organisation with no SNILS, and region "R"
        ''' give "T № 12, ИНН: ???, СНИЛС: ???, R".
        ''' </summary>
        Private Function GetDescription() As String
            ' Placeholder shown for a missing INN, OGRN or SNILS.
            Dim proceduresNameEmptyProperty As String = "???"
            Dim result As New Text.StringBuilder

            result.Append(ProcedureTpl)

            Dim innText As String = Me.Inn
            Dim verdictText As String = Me.VerdictId.Trim()

            If String.IsNullOrEmpty(innText) Then
                innText = proceduresNameEmptyProperty
            End If

            result.Append(" ")
            result.AppendFormat("№ {0}, ИНН: {1}", verdictText, innText)

            If IsOrganization Then
                Dim ogrnText As String = Me.Ogrn

                If String.IsNullOrEmpty(ogrnText) Then
                    ogrnText = proceduresNameEmptyProperty
                End If

                result.Append(", ")
                result.AppendFormat("ОГРН: {0}", ogrnText)
            Else
                Dim snilsText As String = Me.Snils

                If String.IsNullOrEmpty(snilsText) Then
                    snilsText = proceduresNameEmptyProperty
                Else
                    ' Snils is stored without formatting, so it is formatted again here for
                    ' display.
                    snilsText = StringUtils.FormatSnils(snilsText)
                End If

                result.Append(", ")
                result.AppendFormat("СНИЛС: {0}", snilsText)
            End If

            ' Only one location is appended: the region when present, otherwise the city.
            If Not String.IsNullOrEmpty(Region) Then
                result.Append(", ")
                result.Append(Region)
            ElseIf Not String.IsNullOrEmpty(City) Then
                result.Append(", ")
                result.Append(City)
            End If

            Return result.ToString
        End Function


        Public Sub New()
        End Sub

        Public Sub New(ByVal row As Data.viewManagerProcedureListDS.ViewManagerProcedureListRow, ByVal isCurrent As Boolean)
            _row = row
            ' Id is inherited from BaseProcedureItem and takes the managed-procedure key.
            ' ProcedureID below takes the procedure type key that IsOrganization checks.
            Me.Id = row.manproc_id
            _debtorName = row.d_name
            _procTpl = row.procedure_type_name
            _isClosed = row.closed
            _verdictId = row.verdict_def_id
            _isCurrent = isCurrent

            _deptorId = row.deptor_id
            _procedureID = row.procedure_id
            _managerId = row.manager_id

            'Новые поля в программе: ИНН, ОГРН, СНИЛС
            _inn = row.inn
            _ogrn = String.Empty
            ' OGRN and SNILS columns may be null, so they default to empty strings and are read
            ' only when present.
            If Not row.IsogrnNull Then
                _ogrn = row.ogrn
            End If

            _snils = String.Empty
            _formattedSnils = String.Empty
            If Not row.IssnilsNull Then
                _snils = StringUtils.ClearSnilsFormat(row.snils)
                _formattedSnils = StringUtils.FormatSnils(row.snils)
            End If

            ' Leading and trailing dots are stripped from the region text.
            _region = row.region1.Trim("."c) 'регион это "район"
            _city = row.city

            ' Called before the short name and name parts are set; the description does not use
            ' them.
            _description = GetDescription()

            _shortDebtorName = String.Empty
            If Not row.Isd_shortnameNull Then
                _shortDebtorName = row.d_shortname
            End If

            _lastname = String.Empty
            _firstname = String.Empty
            _middlename = String.Empty
            If Not row.Isd_lastnameNull Then
                _lastname = row.d_lastname
            End If
            If Not row.Isd_firstnameNull Then
                _firstname = row.d_firstname
            End If
            If Not row.Isd_middlenameNull Then
                _middlename = row.d_middlename
            End If
        End Sub
    End Class


    Public Class SelectProcedureItem
        Inherits ProcedureItem

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property DebtorName() As String
            Get
                ' Fixed prompt text. Because ProcedureTpl is empty, Title turns it into the prompt
                ' followed by a trailing comma.
                Return "Выберите процедуру"
            End Get
        End Property
    End Class

    Public Class CreateProcedureItem
        Inherits BaseProcedureItem

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property Title() As String
            Get
                ' The title ignores debtor and procedure data and always returns TitleCreateProc.
                Return TitleCreateProc
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries no row data; only its type tells it apart from the other placeholders.
    ''' </summary>
    Public Class SearchEmptyProcedureItem
        Inherits ProcedureItem

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Carries no row data; only its type tells it apart from the other placeholders.
    ''' </summary>
    Public Class AllProceduresIsClosedItem
        Inherits ProcedureItem

        Public Sub New()
        End Sub
    End Class


End Namespace
