''' <summary>
''' Chooses a style resource assembly from the Windows version and visual theme, applies it to
''' SmartUI toolbars, status bars and explorer panes, and prepares Xceed grids. ApplyStyleHooks
''' calls GetAssemblyVista, which relies on GetOperatingSystemVersion and GetTheme. When
''' GetAssemblyVista returns Nothing, the control keeps its current style. For grids, SetUpGrid
''' loads data and removes columns that have no settings. RefreshView then applies visibility,
''' sorting, grouping and group-title formatting from the same GridSettings.
''' </summary>
Public Class StyleHelper
    Private Enum BaseOS
        Windows95
        Windows98
        Windows98SE
        WindowsMe
        WindowsNT351
        WindowsNT40
        Windows2000
        WindowsXP
        Windows2003
        WindowsVista
    End Enum

    ''' <summary>
    ''' Finds the folder of the executing assembly by turning its CodeBase URI into a local path,
    ''' and loads the Silver style DLL from that folder. It returns Nothing on any Windows version
    ''' other than XP or Vista, or when no theme name is returned. Assembly.LoadFrom throws if the
    ''' file cannot be loaded.
    ''' </summary>
    Public Shared Function GetAssemblyVista() As System.Reflection.Assembly
        Dim applicationPath As String = IO.Path.GetDirectoryName( _
           New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)

        Dim theme As String = String.Empty
        Dim theme_color As String = String.Empty

        Select Case GetOperatingSystemVersion()

            ' On XP the DLL is loaded only when a theme name exists and the combined condition on
            ' the theme file name and colour holds. Otherwise control leaves the Select and
            ' Nothing is returned.
            Case BaseOS.WindowsXP
                GetTheme(theme, theme_color)
                If Not String.IsNullOrEmpty(theme) Then
                    If theme <> "Luna.msstyles".ToUpper() OrElse _
                        Not (theme_color <> "NormalColor".ToUpper() + theme_color = (theme_color = "Metallic".ToUpper() + theme_color)) <> (theme_color = "HomeStead".ToUpper()) Then
                        Return _
                            System.Reflection.Assembly.LoadFrom(IO.Path.Combine(applicationPath, "Xceed.UI.WindowsXP.Silver.dll"))
                    End If
                End If

            ' On Vista any non-empty theme name is enough.
            Case BaseOS.WindowsVista
                GetTheme(theme, theme_color)
                If Not String.IsNullOrEmpty(theme) Then
                    Return _
                        System.Reflection.Assembly.LoadFrom(IO.Path.Combine(applicationPath, "Xceed.UI.WindowsXP.Silver.dll"))
                End If

            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Three buffers of capacity 260 are passed with matching sizes for the theme name, colour and
    ''' size; the size result is ignored. The name is reduced to its file name and upper-cased, so a
    ''' path ending in Luna.msstyles gives "LUNA.MSSTYLES". When no name comes back, theme becomes
    ''' empty and color keeps the caller's value.
    ''' </summary>
    Public Shared Sub GetTheme(ByRef theme As String, ByRef color As String)
        Dim szName As New System.Text.StringBuilder(260)
        Dim szColor As New System.Text.StringBuilder(260)
        Dim szSize As New System.Text.StringBuilder(260)

        Common.WinAPI.GetCurrentThemeName(szName, 260, szColor, 260, szSize, 260)

        If String.IsNullOrEmpty(szName.ToString()) Then
            theme = String.Empty
        Else
            theme = IO.Path.GetFileName(szName.ToString()).ToUpper()
            color = szColor.ToString().ToUpper()
        End If
    End Sub

#Region " Operating System Version "

    ''' <summary>
    ''' Maps the platform and version numbers from Environment.OSVersion to BaseOS. Any combination
    ''' not matched, such as NT major 10, NT 5.3 or another platform, reaches the Throw. Because
    ''' GetAssemblyVista calls this function, the exception propagates to every ApplyStyleHooks
    ''' caller.
    ''' </summary>
    Private Shared Function GetOperatingSystemVersion() As BaseOS
        Dim OSInfo As OperatingSystem
        Dim ServicePackVersion As Integer

        ' Get the operating system information.
        OSInfo = Environment.OSVersion

        ' Determine the platform.
        Select Case OSInfo.Platform

            Case PlatformID.Win32Windows
                ' Windows 95, Windows 98, Windows 98 SE, Windows Me 
                Select Case OSInfo.Version.Minor
                    Case 0
                        ' Windows 95
                        Return BaseOS.Windows95

                    Case 10
                        ' Windows 98, Windows 98 SE
                        Select Case OSInfo.Version.Revision.ToString
                            Case "2222A"
                                ' Windows 98 SE
                                Return BaseOS.Windows98SE

                            Case Else
                                ' Windows 98
                                Return BaseOS.Windows98

                        End Select

                    Case 90
                        ' Windows Me
                        Return BaseOS.WindowsMe

                End Select
                Exit Select

            Case PlatformID.Win32NT
                ' Windows NT 3.51, Windows NT 4.0, 
                ' Windows 2000, Windows XP, Windows 2003, Windows Vista
                Select Case OSInfo.Version.Major

                    Case 3
                        ' Windows NT 3.51
                        Return BaseOS.WindowsNT351

                    Case 4
                        ' Windows NT 4.0
                        Return BaseOS.WindowsNT40

                    Case 5
                        ' Windows 2000, Windows XP, Windows 2003
                        Select Case OSInfo.Version.Minor

                            Case 0
                                ' Windows 2000
                                Return BaseOS.Windows2000

                            Case 1
                                ' Windows XP
                                Return BaseOS.WindowsXP

                            Case 2
                                ' Windows 2003
                                Return BaseOS.Windows2003

                        End Select

                    ' Every NT 6.x minor version maps to WindowsVista, not only 6.0.
                    Case 6
                        ' Windows Vista
                        Return BaseOS.WindowsVista

                End Select
                Exit Select
        End Select

        Throw New Exception("Failed to determine Windows version")
    End Function

#End Region

#Region " Style State "

    ''' <summary>
    ''' Each overload resolves the assembly again on every call; a Nothing result leaves the
    ''' control's UIStyle untouched.
    ''' </summary>
    Public Shared Sub ApplyStyleHooks(ByVal toolBar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar)
        Dim styleAssembly As System.Reflection.Assembly = GetAssemblyVista()
        If IsNothing(styleAssembly) Then
            Exit Sub
        End If
        toolBar.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Custom
        toolBar.UIStyleResourceAssembly = styleAssembly
    End Sub

    Public Shared Sub ApplyStyleHooks(ByVal statusBar As Xceed.SmartUI.Controls.StatusBar.SmartStatusBar)
        Dim styleAssembly As System.Reflection.Assembly = GetAssemblyVista()
        If IsNothing(styleAssembly) Then
            Exit Sub
        End If
        statusBar.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Custom
        statusBar.UIStyleResourceAssembly = styleAssembly
    End Sub

    Public Shared Sub ApplyStyleHooks(ByVal xceedExplorer As Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane)
        Dim styleAssembly As System.Reflection.Assembly = GetAssemblyVista()
        If IsNothing(styleAssembly) Then
            Exit Sub
        End If
        xceedExplorer.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Custom
        xceedExplorer.UIStyleResourceAssembly = styleAssembly
    End Sub

    Public Shared Sub SetGridSettings(ByVal grid As Xceed.Grid.GridControl, ByVal gridSettings As Common.CS.USettings.GridSettings)
        Common.CS.UI.Helpers.GridHelper.SetUpColumns(grid, gridSettings)
    End Sub

    ''' <summary>
    ''' Loads the data first so the grid's columns exist. The columns are then copied into an
    ''' ArrayList so that removing columns does not change the collection being enumerated. Checkbox
    ''' viewers are replaced with BooleanViewer, and any column without an entry in gridSettings is
    ''' removed, so the settings decide which columns remain.
    ''' </summary>
    Public Shared Sub SetUpGrid(ByVal grid As Xceed.Grid.GridControl, ByVal gridSettings As Common.CS.USettings.GridSettings, ByVal source As Object)
        Common.CS.UI.Helpers.GridHelper.RefreshData(grid, source)
        Dim columns As New ArrayList(grid.Columns)
        For Each column As Xceed.Grid.Column In columns
            If TypeOf column.CellViewer Is Xceed.Grid.Editors.GridCheckBox Then
                column.CellViewer = New BooleanViewer
            End If
            If gridSettings.GetColumnSettings(column.FieldName) Is Nothing Then
                grid.Columns.Remove(column)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The order is visibility, sorting, grouping, then group titles; formScale only affects the
    ''' group header row height.
    ''' </summary>
    Public Shared Sub RefreshView(ByVal grid As Xceed.Grid.GridControl, ByVal gridSettings As Common.CS.USettings.GridSettings, Optional ByVal formScale As Double = 1)
        Common.CS.UI.Helpers.GridHelper.SetVisibleGrid(grid, gridSettings)
        Common.CS.UI.Helpers.GridHelper.SetSortedGrid(grid, gridSettings)
        SetGroupedGrid(grid, gridSettings, formScale)
        Common.CS.UI.Helpers.GridHelper.FormatGroupTitles(grid)
    End Sub

    ''' <summary>
    ''' Resets the sort index and clears existing templates so repeated calls do not stack groups.
    ''' It adds one group per grouped column in the order GetGroupedColumns returns them, all
    ''' sharing one bold font, then applies them with UpdateGrouping.
    ''' </summary>
    Private Shared Sub SetGroupedGrid(ByVal grid As Xceed.Grid.GridControl, ByVal gridSettings As Common.CS.USettings.GridSettings, Optional ByVal formScale As Double = 1)
        gridSettings.ResetSortIndex()

        grid.GroupTemplates.Clear()

        Dim fontGroup As New Drawing.Font("Segoe UI", 12, Drawing.FontStyle.Bold)
        For Each setColumn As Common.CS.USettings.ColumnSettings In gridSettings.GetGroupedColumns
            SetGroupByTemplate(grid, setColumn, System.Drawing.Color.White, fontGroup, formScale)
        Next

        grid.UpdateGrouping()
    End Sub

    ''' <summary>
    ''' The header height is 33 × formScale rounded by Convert.ToInt32, so a scale of 1.25 gives 41.
    ''' The header row can be neither selected nor made current. VB compares the title with Nothing
    ''' as an empty string, so an empty title also keeps the grid's default group-by title.
    ''' </summary>
    Private Shared Sub SetGroupByTemplate(ByVal grid As Xceed.Grid.GridControl, ByVal groupByColumn As Common.CS.USettings.ColumnSettings, ByVal color As Drawing.Color, ByVal font As Drawing.Font, Optional ByVal formScale As Double = 1)
        Dim titleRow As New CustomGroupManagerRow
        titleRow.Height = Convert.ToInt32(33 * formScale)
        titleRow.CanBeSelected = False
        titleRow.CanBeCurrent = False
        titleRow.TitleFormat = "%ColumnTitle%: %GroupTitle%"
        titleRow.BackColor = color
        titleRow.Font = font

        Dim rowMarging As New Xceed.Grid.GroupMargin
        rowMarging.BackColor = color

        Dim gr As New Xceed.Grid.Group(rowMarging)
        gr.GroupBy = groupByColumn.Name
        gr.HeaderRows.Add(titleRow)
        gr.BackColor = color
        If groupByColumn.Title <> Nothing Then
            gr.GroupByRowTitle = groupByColumn.Title
        End If
        grid.GroupTemplates.Add(gr)
    End Sub

#End Region

End Class
