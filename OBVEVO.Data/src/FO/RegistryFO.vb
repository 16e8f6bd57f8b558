Imports System.Data
Imports GARTARO.Filters.Core

Namespace FO

    ''' <summary>
    ''' The fields a user's filter of the creditors' registry lists can name: the queue and part
    ''' (Registry.filter_queue, Registry.filter_part — the lists take them out of the condition
    ''' and read that queue and part themselves), the creditor's number and date of entry, name and
    ''' INN (the creditor's contact).
    ''' </summary>
    Public NotInheritable Class RegistryFO

        Private Sub New()
        End Sub

        Private Shared ReadOnly _specs As FilterItemsSpecs = CreateSpecs()

        Friend Shared QueueSpec As SFISpec
        Friend Shared PartSpec As SFISpec

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return _specs
            End Get
        End Property

        Private Shared Function CreateSpecs() As FilterItemsSpecs
            Const Registry As String = "Реестр требований кредиторов"
            Dim specs As New FilterItemsSpecs(AMADataMap.Current.Table("CreditorRegistry", Registry))
            QueueSpec = New SFISpec(specs, FOHelper.Column("Registry", Registry, "filter_queue", SqlDbType.NVarChar, "Очередь"), "Очередь")
            PartSpec = New SFISpec(specs, FOHelper.Column("Registry", Registry, "filter_part", SqlDbType.NVarChar, "Часть"), "Часть")
            Dim spec0 As New NFISpec(specs, FOHelper.Column("CreditorRegistry", Registry, "creditor_no", SqlDbType.Int, "Номер кредитора"), "Номер кредитора", NFISpec.NFISubFormat.Integer)
            Dim spec1 As New DFISpec(specs, FOHelper.Column("CreditorRegistry", Registry, "date_in", SqlDbType.DateTime, "Дата внесения записи"), "Дата внесения записи")
            Dim spec2 As New SFISpec(specs, FOHelper.Column("Contact", "Контакты", "lastname", SqlDbType.NVarChar, "Наименование (фамилия) кредитора"), "Наименование (фамилия) кредитора")
            Dim spec3 As New SFISpec(specs, FOHelper.Column("Contact", "Контакты", "inn", SqlDbType.NVarChar, "ИНН кредитора"), "ИНН кредитора")
            Return specs
        End Function

        ''' <summary>A filter of one queue and part of the registry, named as the list shows it.</summary>
        Friend Shared Function QueueFilter(ByVal name As String, ByVal queue As Byte, ByVal part As Byte) As NamedCustomDBFilter
            Return FOHelper.Filter(F, name,
                QueueSpec.CreateField(CompareStringVariants.Equal, queue.ToString(), True),
                PartSpec.CreateField(CompareStringVariants.Equal, part.ToString(), True))
        End Function

        ''' <summary>The queues and parts of a debtor's registry (of a developer's with builder) and their names.</summary>
        Friend Shared Function Queues(ByVal builder As Boolean) As IEnumerable(Of Tuple(Of Byte, Byte, String))
            Dim list As New List(Of Tuple(Of Byte, Byte, String)) From {
                Tuple.Create(CByte(1), CByte(1), "Первая очередь"),
                Tuple.Create(CByte(2), CByte(1), "Вторая очередь")}
            Dim third As Byte = If(builder, CByte(10), CByte(3))
            For part As Byte = 1 To 4
                list.Add(Tuple.Create(third, part, String.Format("Третья очередь (часть {0})", part)))
            Next
            If builder Then
                For part As Byte = 1 To 4
                    list.Add(Tuple.Create(CByte(3), part, String.Format("Четвертая очередь (часть {0})", part)))
                Next
            End If
            Return list
        End Function

    End Class

    ''' <summary>
    ''' The filters of the list of the registry's claims: all claims or those of one queue and part
    ''' (a developer's queues with PredefinedFiltersBuilder), and whether archived versions show.
    ''' </summary>
    Public NotInheritable Class RegistryClaimFO
        Inherits BaseFO

        ''' <summary>The name of the second filter that leaves the archived versions out.</summary>
        Public Const NoArchiveName As String = "Без архивных записей"

        Private Shared ReadOnly _instance As New RegistryClaimFO()
        Private ReadOnly _builder As New ArrayList()

        Private Sub New()
            MyBase.New(RegistryFO.F, "Все требования")
            For Each queue In RegistryFO.Queues(False)
                AddPredefined(RegistryFO.QueueFilter(queue.Item3, queue.Item1, queue.Item2))
            Next
            _builder.Add(AllFilter)
            For Each queue In RegistryFO.Queues(True)
                _builder.Add(RegistryFO.QueueFilter(queue.Item3, queue.Item1, queue.Item2))
            Next
            AddSecond(New NamedCustomDBFilter(RegistryFO.F, "Все записи"))
            AddSecond(New NamedCustomDBFilter(RegistryFO.F, NoArchiveName))
        End Sub

        Public Shared ReadOnly Property Instance As RegistryClaimFO
            Get
                Return _instance
            End Get
        End Property

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return RegistryFO.F
            End Get
        End Property

        ''' <summary>The first filters of a developer's registry (queue 10 its third, queue 3 its fourth).</summary>
        Public ReadOnly Property PredefinedFiltersBuilder As IList
            Get
                Return _builder
            End Get
        End Property

        ''' <summary>Whether the (second) filter leaves the archived versions of the claims out.</summary>
        Public Shared Function IsNoArchiveFilter(ByVal filter As NamedCustomDBFilter) As Boolean
            Return filter IsNot Nothing AndAlso filter.Name = NoArchiveName
        End Function

    End Class

    ''' <summary>
    ''' The filters of the list of the registry's creditors: all or one queue and part, and which
    ''' creditors (all, those with a claim in the registry, those excluded from it).
    ''' </summary>
    Public NotInheritable Class RegistryCreditorFO
        Inherits BaseFO

        Private Const IncludedName As String = "Включенные в реестр"
        Private Const ExcludedName As String = "Исключенные из реестра"

        Private Shared ReadOnly _instance As New RegistryCreditorFO()
        Private ReadOnly _builder As New ArrayList()

        Private Sub New()
            MyBase.New(RegistryFO.F, "Все кредиторы")
            For Each queue In RegistryFO.Queues(False)
                AddPredefined(RegistryFO.QueueFilter(queue.Item3, queue.Item1, queue.Item2))
            Next
            _builder.Add(AllFilter)
            For Each queue In RegistryFO.Queues(True)
                _builder.Add(RegistryFO.QueueFilter(queue.Item3, queue.Item1, queue.Item2))
            Next
            AddSecond(New NamedCustomDBFilter(RegistryFO.F, "Все записи"))
            AddSecond(New NamedCustomDBFilter(RegistryFO.F, IncludedName))
            AddSecond(New NamedCustomDBFilter(RegistryFO.F, ExcludedName))
        End Sub

        Public Shared ReadOnly Property Instance As RegistryCreditorFO
            Get
                Return _instance
            End Get
        End Property

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return RegistryFO.F
            End Get
        End Property

        Public ReadOnly Property PredefinedFiltersBuilder As IList
            Get
                Return _builder
            End Get
        End Property

        ''' <summary>Which creditors the (second) filter asks for.</summary>
        Public Shared Function GetFilter(ByVal filter As NamedCustomDBFilter) As BO.RegistryFilter
            If filter Is Nothing Then Return BO.RegistryFilter.All
            Select Case filter.Name
                Case IncludedName
                    Return BO.RegistryFilter.Included
                Case ExcludedName
                    Return BO.RegistryFilter.Excluded
                Case Else
                    Return BO.RegistryFilter.All
            End Select
        End Function

    End Class

    ''' <summary>
    ''' The filters of the list of current claims (paid as they fall due, queues 11-15: the first
    ''' to the fifth): all or one queue (Registry.filter_queue, which the list reads itself).
    ''' </summary>
    Public NotInheritable Class RegistryCurFO
        Inherits BaseFO

        Private Shared ReadOnly _instance As New RegistryCurFO()
        Private ReadOnly _physical As New ArrayList()

        Private Shared ReadOnly QueueNames As String() = {"Первая очередь", "Вторая очередь", "Третья очередь", "Четвертая очередь", "Пятая очередь"}

        Private Sub New()
            MyBase.New(RegistryFO.F, "Все текущие требования")
            _physical.Add(AllFilter)
            For i As Integer = 0 To QueueNames.Length - 1
                AddPredefined(CurrentQueue(i))
                _physical.Add(CurrentQueue(i))
            Next
        End Sub

        Private Shared Function CurrentQueue(ByVal index As Integer) As NamedCustomDBFilter
            Return FOHelper.Filter(RegistryFO.F, QueueNames(index), RegistryFO.QueueSpec.CreateField(CompareStringVariants.Equal, (11 + index).ToString(), True))
        End Function

        Public Shared ReadOnly Property Instance As RegistryCurFO
            Get
                Return _instance
            End Get
        End Property

        Public Shared ReadOnly Property F As FilterItemsSpecs
            Get
                Return RegistryFO.F
            End Get
        End Property

        ''' <summary>The filters of a citizen's current claims (the same five queues).</summary>
        Public ReadOnly Property PredefinedFiltersPhysical As IList
            Get
                Return _physical
            End Get
        End Property

    End Class

End Namespace
