Imports OBVEVO.UIBase
Imports OBVEVO.UI

Imports Xceed.SmartUI.Controls.ExplorerTaskPane
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.MenuBar
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI.Controls.StatusBar

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Группа раздела реестра на панели слева.
    ''' </summary>
    ''' <remarks>
    ''' Элемент верхнего уровня в реестре.
    ''' </remarks>
    Public Class SectionGroup
        Inherits Group
#Region " Constructors "
        ''' <summary>
        ''' Создает экземпляр представления элемента реестра на панели слева.
        ''' </summary>
        ''' <param name="section">Элемент раздела реестра.</param>
        ''' <param name="commandController">Реализация контроллера.</param>
        Sub New(ByVal section As OBVEVO.UI.AMASection, _
         ByVal commandController As OBVEVO.UIBase.IController)
            ' This runs first so that m_commandItems exists and the font is set before CreateItems
            ' adds commands.
            Me.New()

            Me.Text = section.Name
            m_Command = section.Command
            m_Controller = commandController
            m_section = section
            ' Can be Nothing, in which case CreateItems adds no items.
            m_Items = ToActionNodes(SectionCatalog.GetPanelActions(section.Name))
            m_imageBackground = section.ImageBackground

            CreateItems()
        End Sub
#End Region

#Region " Properties "
#Region "Парамтры"
        Private m_Command As String
        Private m_caption As String
        Private m_Controller As OBVEVO.UIBase.IController
        Private m_isActive As Boolean
        Private m_section As AMASection
        Private m_Items() As ActionNode
        Private m_defaultExpanded As Boolean = False
        Private m_commandItems As ArrayList
        Private Components As System.ComponentModel.IContainer
        Private m_imageBackground As String

        Protected ReadOnly Property AMAState() As WorkspaceState
            Get
                Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

#End Region

        Public Overrides ReadOnly Property CanBeSelected() As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Показывает, раскрыт ли группа.
        ''' </summary>
        ''' <remarks>
        ''' В отличие от свойства <see cref="ExplorerTaskPane.Group.Expanded" />
        ''' (группа может быть раскрыта и свёрнута автоматически, при
        ''' активизации, деактивации), признак раскрытия, заданный этим
        ''' свойством, сохраняется. Таким образом, если вызовом метода
        ''' <see cref="SetActive" /> была раскрыта группа, которая была в
        ''' свёрнутом состоянии, то при деактивации, группа вновь будет
        ''' свёрнута.
        ''' </remarks>
        Public Property DefaultExpanded() As Boolean
            Get
                Return m_defaultExpanded
            End Get
            Set(ByVal Value As Boolean)
                m_defaultExpanded = Value
            End Set
        End Property
        ''' <summary>
        ''' Определяет, является ли раздел реестра текущим.
        ''' </summary>
        ''' <value>
        ''' True - раздел текущий, False - нет.
        ''' </value>
        Public ReadOnly Property IsActive() As Boolean
            Get
                Return m_isActive
            End Get
        End Property
        ''' <summary>
        ''' Определяет, недоступен ли раздел в текущем состоянии.
        ''' </summary>
        ''' <value>
        ''' True - раздел требует выбранной процедуры и отображается недоступным.
        ''' False - раздел доступен.
        ''' </value>
        Public ReadOnly Property IsNotActiveEnabled() As Boolean
            Get
                ' The housing registry is unavailable without a procedure. It is also unavailable
                ' when a debtor procedure is selected and the debtor is not a builder.
                If m_section.Name = "Реестр жилых помещений" Then
                    Return Not AMAState.IsProcedureSelect _
                        OrElse (AMAState.IsDebtorProcedureSelected AndAlso Not AMAState.IsBuilderDeptor)
                Else
                    ' Sections are matched by their exact displayed name, so renaming a section
                    ' turns this check off for it. Outside the housing registry, only these
                    ' sections need a selected procedure.
                    Return (m_section.Name = "Анализ" _
                        OrElse m_section.Name = "Конкурсная масса" _
                        OrElse m_section.Name = "Делопроизводство" _
                        OrElse m_section.Name = "Доходы/Расходы" _
                        OrElse m_section.Name = "Реестр кредиторов" _
                        OrElse m_section.Name = "Текущие требования" _
                        OrElse m_section.Name = "Печать документов" _
                        OrElse m_section.Name = "Аналитикс") AndAlso Not AMAState.IsProcedureSelect
                End If

            End Get
        End Property
        ''' <summary>
        ''' Получает комманду открытия реестра.
        ''' </summary>
        Public ReadOnly Property Command() As String
            Get
                Return m_Command
            End Get
        End Property
        ''' <summary>
        ''' Получает контроллер.
        ''' </summary>
        Public ReadOnly Property Controller() As OBVEVO.UIBase.IController
            Get
                ' Resolved from the section name on every read. ExecuteCommand uses the controller
                ' passed to the constructor instead.
                Return SectionCatalog.GetControllerInstance(m_section.Name)
            End Get
        End Property
        ''' <summary>
        ''' Получение родительского элемента. 
        ''' </summary>
        Public ReadOnly Property Parent() As SectionPanel
            Get
                Return CType(MyBase.ParentSmartControl, SectionPanel)
            End Get
        End Property
#End Region
        ''' <summary>
        ''' Для прорисовки фона группы.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub PaintItemsBackground( _
            ByVal e As Xceed.SmartUI.SmartPaintEventArgs)
            MyBase.PaintItemsBackground(e)

            ' The background is drawn only for an expanded group that has an image name.
            If MyBase.Expanded AndAlso m_imageBackground IsNot Nothing Then
                Dim background As Image = OBVEVO.UIBase.IconList.GetImage(m_imageBackground)
                ' Draws a square, sized by the smallest of the image height and the items area
                ' width and height, anchored to the bottom-right corner. For example, image 64,
                ' area 180x40: size 40, drawn at X+140, Y+0.
                Dim lSize As Integer = Math.Min(Math.Min(background.Height, _
                    e.Bounds.Width), _
                    e.Bounds.Height)
                Dim lX As Integer = e.Bounds.X _
                    + e.Bounds.Width - lSize
                Dim lY As Integer = e.Bounds.Y _
                    + e.Bounds.Height - lSize
                e.Graphics.DrawImage(background, lX, lY, lSize, lSize)
            End If
        End Sub
        ''' <summary>
        ''' Правая граница области команды в заголовке группы.
        ''' </summary>
        Private ReadOnly Property SplitterLocal() As Integer
            Get
                ' The command area ends 26 px before the group's right edge. For example, width
                ' 200 gives 174.
                Return MyBase.Bounds.Width - 26
            End Get
        End Property
        ''' <summary>
        ''' Граница области команды с учётом отступа панели.
        ''' </summary>
        Private ReadOnly Property SplitterBase() As Integer
            Get
                ' The boundary plus the panel margin. With width 200 and the designer's
                ' MarginWidth of 10, this gives 184.
                Dim gap As Integer = CType(ParentSmartControl, SmartExplorerTaskPane).MarginWidth
                Return SplitterLocal + gap
            End Get
        End Property
        ''' <summary>
        ''' Меняет курсор над областью команды.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub GroupMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
         Handles MyBase.MouseMove
            ' The hand cursor is shown only over the command area of a group that is not current.
            If (e.X < SplitterLocal AndAlso Not IsActive) Then
                Cursor = System.Windows.Forms.Cursors.Hand
            Else
                Cursor = System.Windows.Forms.Cursors.Default
            End If
        End Sub
        ''' <summary>
        ''' Выполняет команду раздела или раскрывает/сворачивает группу.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub GroupMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) _
         Handles MyBase.MouseUp
            ' Left of the boundary, the section command runs even for the current group. The rest
            ' of the header toggles expansion.
            If e.X < SplitterBase Then
                ExecuteCommand()
            Else
                DoClick(ClickSource.Code)
            End If
        End Sub

        Protected Overrides Sub OnClick(ByVal e As SmartItemClickEventArgs)
            ' Only clicks raised by code (the DoClick in GroupMouseUp) toggle the group, so
            ' expansion changes only through the header's right-hand area. The resulting state is
            ' saved as DefaultExpanded so that SetActive(False) restores the user's choice.
            If (e.Source = ClickSource.Code) Then
                MyBase.OnClick(e)
                m_defaultExpanded = MyBase.Expanded
            End If
        End Sub


        ''' <summary>
        ''' The section catalog lists panel commands as MenuItem2, the same node under another name;
        ''' this copies them, children included, into ActionNode.
        ''' </summary>
        Private Shared Function ToActionNodes(ByVal items As MenuItem2()) As ActionNode()
            If items Is Nothing Then Return Nothing
            Return Array.ConvertAll(items, Function(i) If(i.Children IsNot Nothing, New ActionNode(ToActionNodes(i.Children)),
                                                            New ActionNode(i.Command, i.Parameters, CType(i.Access, RegistrationMode))))
        End Function

        ''' <summary>
        ''' Создает подгруппы и элементы меню.
        ''' </summary>
        Private Sub CreateItems()
            Dim Items As ActionNode()
            Dim item As ActionNode
            Dim box As CommandTask
            Dim folder As TruncatingMenuTool

            '
            ' Создадим элементы команд и папок
            '
            If Not m_Items Is Nothing Then
                Items = m_Items
                For Each item In Items
                    If Not item.Children Is Nothing Then

                        '
                        ' Подгруппа со списком команд
                        '
                        folder = New TruncatingMenuTool()
                        folder.FitWidthToLayout = True
                        folder.Image = OBVEVO.UIBase.IconList.GetImage("folder_open.gif")
                        For Each subItem As ActionNode In item.Children
                            '
                            ' Команда 
                            '
                            Dim subMenuItem As New CommandMenuItem(subItem)
                            ' Only CommandMenuItem and CommandTask go into m_commandItems, because
                            ' RefreshItems casts every entry to one of these two types.
                            m_commandItems.Add(subMenuItem)
                            folder.Items.Add(subMenuItem)
                        Next
                        '
                        ' Добавим в таг текст
                        '
                        folder.Tag = folder.Items(0).Text
                        ' The Tag set above holds the full caption that TruncatingMenuTool
                        ' shortens on every paint. Items(0) is the first command, so a folder
                        ' needs at least one child.
                        MyBase.Items.Add(folder)
                    ElseIf item.Command.ActionType = ActionTypes.Empty Then
                        ' Separators are kept out of m_commandItems, so RefreshItems never touches
                        ' them.
                        MyBase.Items.Add(New SeparatorMenuItem())
                    Else
                        '
                        ' Команда 
                        '
                        box = New CommandTask(item)
                        MyBase.Items.Add(box)
                        m_commandItems.Add(box)
                    End If
                Next
            End If
        End Sub

#Region " Constructors "

        ''' <summary>
        ''' Создает экземпляр представления элемента реестра на панели слева.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' Must exist before CreateItems, which the section constructor calls after this one.
            m_commandItems = New ArrayList()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Освобождает ресурсы.
        ''' </summary>
        ''' <param name="disposing">True - уничтожить управляемые ресурсы, False иначе.</param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not (Components Is Nothing) Then
                Components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
#End Region
#Region " Windows Form Designer generated code "
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, _
                                           System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        End Sub
#End Region

        Public Sub ExecuteCommand()
            ' DoCommand runs synchronously, so the wait cursor stays for its duration.
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            m_Controller.DoCommand(m_Command)
            Cursor = System.Windows.Forms.Cursors.Default
        End Sub

        Private Sub StylizeItem()
            ' Цвет заголовка: недоступный, текущий или обычный
            If IsNotActiveEnabled AndAlso Not IsActive Then
                ForeColor = System.Drawing.SystemColors.GrayText
            ElseIf IsActive Then
                ForeColor = System.Drawing.Color.Firebrick
            Else
                ResetForeColor()
            End If
        End Sub
        ''' <summary>
        ''' Помечает пункт в меню как текущий или как обычный.
        ''' </summary>
        ''' <param name="active">Является ли пункт текущим.</param>
        Public Sub SetActive(ByVal active As Boolean)
            m_isActive = active
            StylizeItem()

            ' Activation forces expansion without touching DefaultExpanded, so deactivation
            ' returns the group to its saved state.
            If active Then
                Expanded = True
            Else
                Expanded = DefaultExpanded
            End If

            ' Command visibility may depend on the new state, so it is refreshed after every
            ' activation change.
            RefreshItems()
        End Sub
        ''' <summary>
        ''' Обновляет отображение команд группы.
        ''' </summary>
        Public Sub RefreshItems()
            Dim item As SmartItem

            For Each item In m_commandItems
                If TypeOf item Is CommandTask Then
                    CType(item, CommandTask).UpdateVisibility()
                Else
                    CType(item, CommandMenuItem).UpdateVisibility()
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Панель меню слева: Реестры (секции).
    ''' </summary>
    Public Class SectionPanel

#Region " Constructors "

        ''' <summary>
        ''' Создает экземпляр панели.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            IsFocusDown = False

            InitializeComponent()
            StyleHelper.ApplyStyleHooks(Me)
            ' Reads AMABaseController.Instance, so the controller must exist before the panel is
            ' constructed.
            LoadSections()

        End Sub
#End Region
        Private IsFocusDown As Boolean
        Private m_groups As ArrayList

        ''' <summary>
        ''' Текущий группа.
        ''' </summary>
        Private m_CurrentGroup As SectionGroup
        Public Property CurrentGroup() As SectionGroup
            Get
                If (m_CurrentGroup Is Nothing AndAlso Items.Count > 1) Then
                    Return CType(Items(1), SectionGroup)
                Else
                    Return m_CurrentGroup
                End If
            End Get
            Set(ByVal Value As SectionGroup)
                m_CurrentGroup = Value
            End Set
        End Property


        Public ReadOnly Property PointGlygh() As Point
            Get
                ' Items(0) is the spacer added in CreateGroup. The point lies 19 px left of its
                ' right edge and 5 px above it; for example, X 0, width 200, Y 10 gives (181, 5).
                Dim lp As SmartItem = Items(0)
                Return New Point(lp.DisplayRectangle.X + _
                    lp.DisplayRectangle.Width - 19, lp.DisplayRectangle.Y - 5)
            End Get
        End Property


        Protected ReadOnly Property AMAState() As WorkspaceState
            Get
                Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' Раздел, в котором находится пользователь в данный момент.
        ''' </summary>
        Private ReadOnly Property CurrentSection() As String
            Get
                ' Converted to a command because groups are identified by Command.
                Dim section As String = AMAState.CurrentSection
                Return SectionCatalog.GetSectionName(section)
            End Get
        End Property
        ''' <summary>
        ''' Раскрывает только текущий раздел.
        ''' </summary>
        Public Sub SyncExpandedToSection()
            Dim entry As SectionGroup
            Dim isCurrent As Boolean
            For Each entry In m_groups
                isCurrent = (entry.Command = CurrentSection)
                ' With DefaultExpanded cleared, later deactivation collapses every group,
                ' including the one expanded now.
                entry.DefaultExpanded = False
                entry.Expanded = isCurrent
            Next entry
        End Sub
        ''' <summary>
        ''' Раскрывает все разделы.
        ''' </summary>
        Public Sub ExpandAllGroups()
            Dim entry As SectionGroup
            For Each entry In m_groups
                ' Same effect as ExpandGroupsDefault: expanded groups also stay expanded after
                ' deactivation.
                entry.DefaultExpanded = True
                entry.Expanded = True
            Next entry
        End Sub
        ''' <summary>
        ''' Показывает, в каком разделе находятся и заставляет это отобразить.
        ''' </summary>
        Public Sub ActivateCurrentSection()

            Dim entry As SectionGroup
            For Each entry In m_groups
                ' m_CurrentGroup changes only when a group matches, so with no match it keeps the
                ' previous group.
                If entry.Command = CurrentSection Then
                    entry.SetActive(True)
                    m_CurrentGroup = entry
                Else
                    entry.SetActive(False)
                End If
            Next entry
            ' Repaints immediately instead of waiting for the next paint message.
            Update()
        End Sub
        ''' <summary>
        ''' Обновляет элементы текущей группы.
        ''' </summary>
        Public Sub RefreshCurrentGroup()
            If m_CurrentGroup IsNot Nothing Then
                m_CurrentGroup.RefreshItems()
            End If
        End Sub
        ''' <summary>
        ''' Раскрывает все разделы.
        ''' </summary>
        Public Sub ExpandGroupsDefault()
            Dim entry As SectionGroup
            For Each entry In m_groups
                ' раскроем группу
                entry.Expanded = True
                entry.DefaultExpanded = True

            Next entry
        End Sub
        ''' <summary>
        ''' Закрывает все разделы.
        ''' </summary>
        Public Sub CollapseAllGroups()
            Dim entry As SectionGroup
            For Each entry In m_groups
                ' закроем группу
                entry.Expanded = False
                entry.DefaultExpanded = False
            Next entry
        End Sub
        ''' <summary>
        ''' Передаёт фокус панели после щелчка по пустому месту.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Protected Sub OnPanelMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp
            ' Focus is taken only when the matching mouse-down landed on empty space while the
            ' panel was unfocused.
            If IsFocusDown Then
                Focus()
                IsFocusDown = False
            End If
        End Sub
        ''' <summary>
        ''' Запоминает щелчок по пустому месту панели.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Protected Sub OnPanelMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
            ' The spacer counts as empty space.
            Dim item As SmartItem = GetItemAtPoint(New Point(e.X, e.Y))

            '
            ' Проверяем, что под курсором пустое место или элемент отступа
            '
            If item Is Nothing OrElse TypeOf item Is GlyphTool Then
                '
                ' Проверяем, что не в фокусе
                '
                If Focused = False Then
                    IsFocusDown = True
                End If
            End If
        End Sub
        ''' <summary>
        ''' Создаем группы для каждого раздела реестра.
        ''' </summary>
        Private Sub CreateGroup(ByVal sections As OBVEVO.UI.AMASection())
            Dim section As AMASection
            Dim newGroup As SectionGroup

            ' прорисовка
            BeginInit()
            SuspendLayout()

            '
            ' Элемент для отступа
            '
            Dim panel As New GlyphTool()
            ' The spacer is added first, so Items(0) is always the GlyphTool and section groups
            ' start at index 1.
            Items.Add(panel)

            '
            ' Пункты 
            '
            m_groups = New ArrayList()
            For Each section In sections
                newGroup = New SectionGroup(section, CType(AMABaseController.Instance, IController))

                ' Groups are matched to the current section by command, not by name.
                If CurrentSection = section.Command Then
                    m_CurrentGroup = newGroup
                    newGroup.SetActive(True)
                Else
                    newGroup.SetActive(False)
                End If

                Items.Add(newGroup)
                m_groups.Add(newGroup)
            Next section

            ResumeLayout(False)
            EndInit()
        End Sub

        ''' <summary>
        ''' Генерирует разделы и придает им внешний вид.
        ''' </summary>
        Protected Sub LoadSections()
            ' A SectionController supplies its own section list; any other controller gets the
            ' list from the helper.
            If TypeOf AMABaseController.Instance Is SectionController Then
                CreateGroup(AmaSections.Sections)
            Else
                CreateGroup(SectionCatalog.GetSections(Nothing))
            End If
        End Sub

        ''' <summary>
        ''' Элемент отступа в начале панели.
        ''' </summary>
        Public Class GlyphTool
            Inherits Tool

            ''' <summary>
            ''' Stretches across the whole panel width.
            ''' </summary>
            Public Sub New()
                FitWidthToLayout = True
            End Sub

            Public Overrides ReadOnly Property CanBeSelected() As Boolean
                Get
                    Return False
                End Get
            End Property

            Protected Overloads Overrides Function _
             CalculateSize(ByVal graphics As System.Drawing.Graphics, _
             ByVal font As System.Drawing.Font, _
             ByVal format As System.Drawing.StringFormat) As Size
                ' A fixed 10x8, independent of font, giving a small gap above the first group.
                Return New Size(10, 8)
            End Function

            ''' <summary>
            ''' Empty, so the spacer draws nothing.
            ''' </summary>
            Protected Overrides Sub PaintForeground( _
             ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
            End Sub
        End Class
    End Class
End Namespace
