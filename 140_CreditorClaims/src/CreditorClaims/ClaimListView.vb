' A grid content view for the claim and creditor registries. At construction it shows the bottom
' body panel and hides the review panel. When settings are saved, it copies a queue-type filter
' from this grid to the paired grid. Before loading, it installs QueueNameComparer on the default
' group column, so group rows follow a fixed queue order instead of alphabetical order. Two shared
' helpers open a path through the shell and add a text-and-icon banner to a panel.
Imports System.ComponentModel
Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.WinAPIWrapper
Imports OBVEVO.Data
Imports OBVEVO.Data.CS
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Declension
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms

Namespace CreditorClaims
    ''' <summary>
    ''' Контент вьюха для кредиторки
    ''' </summary>
    Public Class ClaimListView
        Inherits ExtGridControl

        ''' <summary>
        ''' CType throws InvalidCastException if State holds any other type.
        ''' </summary>
        Private ReadOnly Property ContentViewState2 As RegistryQueueBase
            Get
                Return CType(Me.State, RegistryQueueBase)
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            InitPanels()
            Me.IsShowInstruction = True
        End Sub

        ''' <summary>
        ''' m_Inited is Shared, so after the first instance is constructed it reads True for every
        ''' instance.
        ''' </summary>
        Private Sub InitPanels()
            pnlBodyBottom.Visible = True
            pnlReviewBottom.Visible = False
            m_Inited = True
        End Sub
        ''' <summary>
        ''' Признак готовности вьюхи
        ''' </summary>
        Private Shared m_Inited As Boolean = False

        Private Shared m_Text As String = String.Empty
        ''' <summary>
        ''' Загрузка интерфейса
        ''' </summary>
        ''' <param name="RebuildAllFilters"></param>
        Public Overrides Sub LoadInterface(ByVal RebuildAllFilters As Boolean)
            MyBase.LoadInterface(RebuildAllFilters)
        End Sub
        ''' <summary>
        ''' Перенос фильтра по очереди в настройки второго грида
        ''' </summary>
        Public Overrides Sub OnSettingsSaved()
            ' Pairs the grids: "RegistryClaim grid" maps to "RegistryCreditor grid". Any other
            ' grid name, including the creditor grid, maps to "RegistryClaim grid".
            Dim anotherGridName = CStr(IIf(Me.GridName = "RegistryClaim grid", "RegistryCreditor grid", "RegistryClaim grid"))
            Dim section = UserSettings.Instance.GetSafeSectionSettings(Me.GridName, WorkspaceState.CachedTitle)
            Dim anotherSection = UserSettings.Instance.GetSafeSectionSettings(anotherGridName, WorkspaceState.CachedTitle)

            ' Copying happens only for filters whose names contain "очеред" or "за реестром". The
            ' paired grid must also have no filter, or a filter of the same kind, so an unrelated
            ' filter chosen there is never overwritten.
            If (Me.ContentViewState.CurrentFilter IsNot Nothing AndAlso section.Filter IsNot Nothing) Then
                If (section.Filter.Name.Contains("очеред") OrElse section.Filter.Name.Contains("за реестром")) AndAlso
                   (anotherSection.Filter Is Nothing OrElse anotherSection.Filter.Name.Contains("очеред") OrElse anotherSection.Filter.Name.Contains("за реестром")) Then
                    ' The old filter settings are deleted first, so the paired grid does not keep
                    ' an orphaned filter under a different name.
                    If anotherSection.Filter IsNot Nothing Then UserSettings.Instance.DeleteFilterSettings(anotherSection.Filter.Key)
                    Dim fs = UserSettings.Instance.GetSafeFilterSettings(anotherGridName, Me.ContentViewState.CurrentFilter.Name, WorkspaceState.CachedTitle)
                    anotherSection.Filter = fs
                    ' Clearing ensures the paired filter holds only the parameters copied below.
                    anotherSection.Filter.FilterParams.Clear()
                    Dim i As Integer = 0
                    For Each fsParam As FilterParamSettings In section.Filter.FilterParams
                        ' Only the first two parameters are copied. With three parameters, indexes
                        ' 0 and 1 are copied and the loop exits when i reaches 2.
                        If (i >= 2) Then Exit For
                        Dim newFsParam = anotherSection.Filter.AddFilterParamSettings(fsParam.Id)
                        newFsParam.CompareVariant = fsParam.CompareVariant
                        newFsParam.Value2ToCompare = fsParam.Value2ToCompare
                        newFsParam.ValueToCompare = fsParam.ValueToCompare
                        i = i + 1
                    Next
                End If
            End If

            ' The base save runs after the paired section has been updated.
            MyBase.OnSettingsSaved()
        End Sub
        ''' <summary>
        ''' Установка сортировки групп по очередям
        ''' </summary>
        Protected Overrides Sub OnGridLoading()
            ' IsBuilderDeptor chooses the naming variant used to build the order list.
            Me.ContentViewGrid.Grid.Columns(Me.DefaultGroupColumn).DataComparer = New QueueNameComparer(Me.AMAState.IsBuilderDeptor)
        End Sub

        Public Shared Sub OpenInShell(ByVal path As String)
            Try
                WinAPIWrapper.ShellExecute(path)
            Catch ex As Exception
                ' Any ShellExecute failure propagates to the caller.
                Throw ex
            End Try
        End Sub

        Public Shared Sub AddInfoBanner(ByVal bannerPanel As Panel, ByVal icon As Image, ByVal infoText As String)
            Dim infoLabel As New Label With {.Text = infoText, .Dock = DockStyle.Left, .Font = New Font("Segoe UI", 9.0F), .ForeColor = Color.FromArgb(109, 109, 138), .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(0, 0, 6, 0)}
            ' Sizing the label to its preferred width keeps it only as wide as its text plus the
            ' 6-pixel right padding.
            infoLabel.Width = infoLabel.PreferredSize.Width
            bannerPanel.Controls.Add(infoLabel)
            ' The panel only grows to fit the label or icon; it never shrinks.
            If bannerPanel.Height < infoLabel.PreferredSize.Height Then
                bannerPanel.Height = infoLabel.PreferredSize.Height
            End If
            Dim iconBox As New PictureBox With {.Image = icon, .Dock = DockStyle.Left, .SizeMode = PictureBoxSizeMode.CenterImage}
            iconBox.Width = iconBox.PreferredSize.Width
            ' WinForms docks controls in reverse z-order, so the icon, added after the label, sits
            ' to the label's left.
            bannerPanel.Controls.Add(iconBox)
            If bannerPanel.Height < iconBox.PreferredSize.Height Then
                bannerPanel.Height = iconBox.PreferredSize.Height
            End If
        End Sub

        Public Class QueueNameComparer
            Implements IComparer

            ''' <summary>
            ''' The flag is fixed at construction, so the lazily built list stays consistent for the
            ''' comparer's lifetime.
            ''' </summary>
            Public Sub New(trooler As Boolean)
                Me.isTrooler = trooler
            End Sub

            Private isTrooler As Boolean = False
            Private roleSortList As ArrayList

            ''' <summary>
            ''' The parameter is used only on the first call. Later calls return the cached list
            ''' whatever flag is passed.
            ''' </summary>
            Private Function getRoleArray(ByVal isTrooler As Boolean) As ArrayList
                If Me.roleSortList Is Nothing Then
                    Dim list As New ArrayList
                    ' Twenty-four names are listed in display order: codes 1 and 2, code 10 parts
                    ' 1–4, code 3 parts 1–4, codes 41 and 42, then parts 1–4 of codes 43, 44 and
                    ' 50. Code 10 groups therefore sort before code 3 groups.
                    list.Add(StringUtils.CreditorQueueName2(1, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(2, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(10, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(10, 2, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(10, 3, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(10, 4, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(3, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(3, 2, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(3, 3, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(3, 4, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(41, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(42, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(43, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(43, 2, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(43, 3, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(43, 4, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(44, 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(44, 2, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(44, 3, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(44, 4, isTrooler, Padezh.Nominative))
                    Dim subid1 As Integer = 50
                    list.Add(StringUtils.CreditorQueueName2(CByte(subid1), 1, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(CByte(subid1), 2, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(CByte(subid1), 3, isTrooler, Padezh.Nominative))
                    list.Add(StringUtils.CreditorQueueName2(CByte(subid1), 4, isTrooler, Padezh.Nominative))
                    Me.roleSortList = list
                End If
                Return Me.roleSortList
            End Function

            ''' <summary>
            ''' Сравнение по порядку элементов в массиве roleSortList
            ''' </summary>
            ''' <param name="x"></param>
            ''' <param name="y"></param>
            ''' <returns></returns>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim rl = getRoleArray(Me.isTrooler)
                ' ArrayList.Contains and IndexOf use Equals, so only exact name matches count. For
                ' example, list index 0 against index 6 returns -1.
                If rl.Contains(x) AndAlso rl.Contains(y) Then Return rl.IndexOf(x).CompareTo(rl.IndexOf(y))

                ' Кредиторы с подтипами
                If (x.ToString.IndexOf(" – ") <> -1 And y.ToString.IndexOf(" – ") <> -1) Then
                    Dim nx = x.ToString.Substring(0, x.ToString.IndexOf(" – "))
                    Dim ny = y.ToString.Substring(0, y.ToString.IndexOf(" – "))
                    If rl.Contains(nx) AndAlso rl.Contains(ny) Then Return rl.IndexOf(nx).CompareTo(rl.IndexOf(ny))
                End If
                ' Culture-sensitive fallback. It is also used when only one of the two names is in
                ' the list, so such pairs are ordered alphabetically rather than by list position.
                Return String.Compare(CStr(x), CStr(y))
            End Function
        End Class
    End Class
End Namespace
