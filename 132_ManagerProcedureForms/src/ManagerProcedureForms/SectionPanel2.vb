' Builds a panel that stacks one SectionControl for each given section from top to bottom, keeps
' them in a list so Refresh can reach each one, and paints a border line on its right edge.
Imports OBVEVO.UI
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
    Partial Public Class SectionPanel2

        ''' <summary>
        ''' Список секций
        ''' </summary>
        Private SectionList As List(Of SectionControl)

        Public Sub New()
            Me.BackColor = ColorScheme.Instance.PanelColor
            InitializeComponent()
        End Sub
        ''' <summary>Собираем панель</summary>
        ''' <param name="sections">Секции к нам</param>
        Public Sub LoadSections(ByVal sections As AMASection())
            ' Layout is suspended while the controls are added, so the docking pass runs once at
            ' ResumeLayout.
            Me.SuspendLayout()
            Me.SectionList = New List(Of SectionControl)()
            ' The sections are added in reverse because the last control added with Top docking
            ' ends up highest, which leaves the first section at the top.
            For Each section As AMASection In sections.Reverse()
                'Получаем UI для секции
                Dim ucSection As New SectionControl(section, AMABaseController.Instance)
                Me.SectionList.Add(ucSection)

                'На форме располагаем c верху
                ucSection.Dock = DockStyle.Top

                'Добавляем на форму
                Me.Controls.Add(ucSection)
            Next
            Me.ResumeLayout(True)
        End Sub


        Public Overrides Sub Refresh()
            MyBase.Refresh()
            ' SectionList is created only in LoadSections, so Refresh must not run before it.
            For Each sect In SectionList
                sect.Refresh()
            Next
        End Sub


        Protected Sub ApplyLayout() Handles Me.VisibleChanged
        End Sub


        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim lineColor As Color = ColorScheme.Instance.BorderColor
            Dim lineWidth As Integer = ColorScheme.Instance.BorderWidth
            Dim Style As ButtonBorderStyle = ButtonBorderStyle.Solid
            ' The side widths are left 0, top 0, right lineWidth and bottom 0; with BorderWidth 1,
            ' only a 1-pixel right border is drawn.
            ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, lineColor, 0, Style, lineColor, 0, Style, lineColor, lineWidth, Style, lineColor, 0, Style)
        End Sub

    End Class
End Namespace
