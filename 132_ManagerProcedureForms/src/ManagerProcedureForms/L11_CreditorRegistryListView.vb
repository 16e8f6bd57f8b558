' Provides the creditor registry grid section and a catalogue of menu command keys that vary by
' folder kind. When constructed, the grid shows the bottom body panel. Before each data load it
' installs a comparer that places group rows in a fixed queue sequence ahead of plain text
' ordering. After settings are saved it copies a queue-type filter onto the companion claim or
' creditor grid. MenuCommandNames holds constant command keys and per-kind arrays. The new-claim
' item arrays and the queue id tables line up by index, so a menu item can be found from a queue
' id pair.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports WinAPIWrapper = OBVEVO.Common.CS.WinAPIWrapper
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Declension

Namespace ManagerProcedureForms
    Public Class RegistryGridView
        Inherits GridSectionControl

        Private Shared viewReview As Boolean
        Private Shared currentQueueName As String = String.Empty

#Region "Common"
        ''' <summary>
        ''' Typed view of the section state. The CType cast throws InvalidCastException if State
        ''' holds anything other than a RegistryQueueBase.
        ''' </summary>
        Private ReadOnly Property ContentViewState2() As RegistryQueueBase
            Get
                Return CType(Me.State, RegistryQueueBase)
            End Get
        End Property

        ''' <summary>
        ''' The section starts in register mode: the button panels are set before instructions are
        ''' enabled.
        ''' </summary>
        Public Sub New()
            SetRegisterReviewBtns()
            IsShowInstruction = True
        End Sub

        Private Sub SetRegisterReviewBtns()
            ' Only one of the two bottom panels is visible at a time: the body panel is shown and
            ' the review panel is hidden.
            Me.pnlBodyBottom.Visible = True
            Me.pnlReviewBottom.Visible = False
            ' viewReview is Shared, so this assignment is seen by every RegistryGridView instance,
            ' not only the one being constructed.
            viewReview = True
        End Sub

        Public Overrides Sub BuildView(resetGroups As Boolean)
            MyBase.BuildView(resetGroups)
        End Sub

        ''' <summary>
        ''' Keeps the claim grid and the creditor grid on the same queue-type filter. When this
        ''' grid's saved filter is queue-type, the companion grid's filter is replaced with one of
        ''' the same name carrying the first two parameters.
        ''' </summary>
        Public Overrides Sub OnSettingsSaved()
            ' Picks the companion grid name. "RegistryClaim grid" maps to "RegistryCreditor grid",
            ' and any other GridName, including the creditor grid itself, maps to "RegistryClaim
            ' grid".
            Dim primaryGridName As String = CStr(IIf(GridName = "RegistryClaim grid", "RegistryCreditor grid", "RegistryClaim grid"))
            Dim outerSettings As USettings.SectionSettings = USettings.UserSettings.Instance.GetSafeSectionSettings(GridName, WorkspaceState.CachedTitle)
            Dim secondarySettings As USettings.SectionSettings = USettings.UserSettings.Instance.GetSafeSectionSettings(primaryGridName, WorkspaceState.CachedTitle)
            ' Nothing is copied unless this grid has an active filter in its state and a filter
            ' stored in its saved settings.
            If Me.ContentViewState.CurrentFilter IsNot Nothing AndAlso outerSettings.Filter IsNot Nothing Then
                ' Only filters whose name contains one of the two fixed fragments count as
                ' queue-type and are mirrored. Any other filter leaves the companion untouched.
                If outerSettings.Filter.Name.Contains("очеред") OrElse outerSettings.Filter.Name.Contains("за реестром") Then
                    ' The companion's filter is overwritten only when it has none or already holds
                    ' a queue-type filter, so a different filter the user chose there is kept.
                    If secondarySettings.Filter Is Nothing OrElse
                       secondarySettings.Filter.Name.Contains("очеред") OrElse secondarySettings.Filter.Name.Contains("за реестром") Then
                        'Copy filters and params
                        If secondarySettings.Filter IsNot Nothing Then
                            ' The old companion filter's stored settings are deleted before the
                            ' replacement is created, so they are not left behind as an orphan.
                            USettings.UserSettings.Instance.DeleteFilterSettings(secondarySettings.Filter.Key)
                        End If
                        ' The new filter is stored under the companion grid name but takes its
                        ' name from this grid's current filter, so both grids show the same filter
                        ' name.
                        Dim newFilterSettings As USettings.FilterSettings = USettings.UserSettings.Instance.GetSafeFilterSettings(primaryGridName, Me.ContentViewState.CurrentFilter.Name, WorkspaceState.CachedTitle)
                        secondarySettings.Filter = newFilterSettings
                        ' Cleared first so the companion ends up with only the parameters copied
                        ' below, whatever GetSafeFilterSettings returned.
                        secondarySettings.Filter.FilterParams.Clear()
                        Dim prmCnt As Integer = 0
                        For Each param As USettings.FilterParamSettings In outerSettings.Filter.FilterParams
                            ' At most two parameters are mirrored. With three parameters in the
                            ' outer filter, the first two are added and the loop exits on the
                            ' third when prmCnt reaches 2.
                            If prmCnt >= 2 Then Exit For
                            ' The parameter is matched by Id, and its compare variant and both
                            ' compare values are then copied onto it.
                            Dim secondaryParam As USettings.FilterParamSettings = secondarySettings.Filter.AddFilterParamSettings(param.Id)
                            secondaryParam.CompareVariant = param.CompareVariant
                            secondaryParam.Value2ToCompare = param.Value2ToCompare
                            secondaryParam.ValueToCompare = param.ValueToCompare
                            prmCnt += 1
                        Next
                    End If
                End If
            End If
        End Sub

        Protected Overrides Sub OnBeforeGridDataLoad()
            ' Replaces the default group column's comparer with a new QueueOrderComparer before
            ' every load, so group rows follow queue order. AMAState.IsBuilderDeptor is handed
            ' over as the flag that shapes the generated queue names.
            ContentViewGrid.Grid.Columns(Me.DefaultGroupColumn).DataComparer = New QueueOrderComparer(AMAState.IsBuilderDeptor)
        End Sub

        ''' <summary>
        ''' Opens the file through the wrapper's ShellExecute. Any exception is thrown on to the
        ''' caller.
        ''' </summary>
        Public Shared Sub OpenWithShell(filePath As String)
            Try
                WinAPIWrapper.ShellExecute(filePath)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Appends a caption label and an icon to the panel, both docked left, and grows the panel
        ''' so neither is clipped.
        ''' </summary>
        Public Shared Sub AddLabelWithIcon(panel As System.Windows.Forms.Panel, image As System.Drawing.Image, caption As String)
            Dim lbl As System.Windows.Forms.Label = New System.Windows.Forms.Label()
            lbl.Text = caption
            lbl.Dock = System.Windows.Forms.DockStyle.Left
            lbl.Font = New System.Drawing.Font("Segoe UI", 9)
            lbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(138, Byte), Integer))
            lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            lbl.Padding = New System.Windows.Forms.Padding(0, 0, 6, 0)
            ' Width is taken from PreferredSize, which includes the 6-pixel right padding, so the
            ' caption keeps a gap on its right side.
            lbl.Width = lbl.PreferredSize.Width
            panel.Controls.Add(lbl)
            ' The panel height only ever grows here. A panel that is already taller keeps its
            ' height.
            If panel.Height < lbl.PreferredSize.Height Then panel.Height = lbl.PreferredSize.Height

            Dim pct As System.Windows.Forms.PictureBox = New System.Windows.Forms.PictureBox()
            pct.Image = image
            pct.Dock = System.Windows.Forms.DockStyle.Left
            pct.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
            pct.Width = pct.PreferredSize.Width
            ' Left-docked controls added later are laid out first, so the picture box added after
            ' the label ends up to the left of the caption.
            panel.Controls.Add(pct)
            If panel.Height < pct.PreferredSize.Height Then panel.Height = pct.PreferredSize.Height
        End Sub


        ''' <summary>
        ''' Orders group values by their position in a fixed queue list, with plain string
        ''' comparison as the fallback. The flag passed to the constructor is kept for the life of
        ''' the instance.
        ''' </summary>
        Public Class QueueOrderComparer : Implements IComparer
            Private isSpouseFolder As Boolean = False


            Public Sub New(tSpouseFolder As Boolean)
                Me.isSpouseFolder = tSpouseFolder
            End Sub

            ''' <summary>
            ''' Cache of the ordered queue names, built once per comparer on the first Compare call
            ''' and reused for every later comparison.
            ''' </summary>
            Private baseList As ArrayList

            ''' <summary>
            ''' The flag only matters when the list is first built, because the queue names produced
            ''' by CreditorQueueName2 depend on it. After that the cached list is returned as is.
            ''' </summary>
            Private Function GetBaseSort(tSpouseFolder As Boolean) As ArrayList
                If baseList Is Nothing Then
                    Dim lst As New ArrayList
                    ' This fixed label is added first, so it gets index 0 and sorts ahead of every
                    ' queue.
                    lst.Add("Нерассмотренные заявления")
                    lst.Add(StringUtils.CreditorQueueName2(1, 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(2, 1, tSpouseFolder, Padezh.Nominative))
                    ' Family 10 is placed between families 2 and 3, so the order is positional and
                    ' not numeric.
                    lst.Add(StringUtils.CreditorQueueName2(10, 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(10, 2, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(10, 3, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(10, 4, tSpouseFolder, Padezh.Nominative))

                    lst.Add(StringUtils.CreditorQueueName2(3, 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(3, 2, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(3, 3, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(3, 4, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(41, 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(42, 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(43, 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(43, 2, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(43, 3, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(43, 4, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(44, 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(44, 2, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(44, 3, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(44, 4, tSpouseFolder, Padezh.Nominative))

                    Dim CreditorQueue_IncludedInPB As Integer = 50 '## CreditorQueueTypeId.IncludedInPB
                    lst.Add(StringUtils.CreditorQueueName2(CByte(CreditorQueue_IncludedInPB), 1, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(CByte(CreditorQueue_IncludedInPB), 2, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(CByte(CreditorQueue_IncludedInPB), 3, tSpouseFolder, Padezh.Nominative))
                    lst.Add(StringUtils.CreditorQueueName2(CByte(CreditorQueue_IncludedInPB), 4, tSpouseFolder, Padezh.Nominative))
                    ' The finished list holds 25 entries: the leading label plus 24 queue names.
                    baseList = lst
                End If
                Return baseList
            End Function

            Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim baseSort As ArrayList = GetBaseSort(isSpouseFolder)
                ' When both values are known queue names, their list positions decide. For
                ' example, the (3,1) name at index 7 compared with the (10,1) name at index 3
                ' gives 1, so it sorts after.
                If baseSort.Contains(x) AndAlso baseSort.Contains(y) Then
                    Return baseSort.IndexOf(x).CompareTo(baseSort.IndexOf(y))
                End If

                '## Обеспечка сортировки очередей с любым количеством приостановлений
                If (x.ToString.IndexOf(" – ") <> -1) And (y.ToString.IndexOf(" – ") <> -1) Then
                    Dim qx As String = x.ToString.Substring(0, x.ToString.IndexOf(" – "))
                    Dim qy As String = y.ToString.Substring(0, y.ToString.IndexOf(" – "))
                    If baseSort.Contains(qx) AndAlso baseSort.Contains(qy) Then
                        Return baseSort.IndexOf(qx).CompareTo(baseSort.IndexOf(qy))
                    End If
                End If

                ' Any other case falls back to culture-sensitive String.Compare on the string
                ' forms.
                Return String.Compare(CStr(x), CStr(y))
            End Function
        End Class
#End Region
    End Class

    ''' <summary>
    ''' String keys for registry menu commands, plus per-folder-kind arrays of item keys and queue
    ''' id pairs.
    ''' </summary>
    Public NotInheritable Class MenuCommandNames
        Public Const PrintRegistry As String = "PrintRegistry"
        Public Const NewClaim As String = "NewClaim"
        Public Const NewStatement As String = "NewStatement"
        Public Const MassRepaymentClaims As String = "MassRepaymentClaims"
        Public Const ClaimProps As String = "ClaimProps"
        Public Const DelClaim As String = "DelClaim"
        Public Const CloneClaim As String = "CloneClaim"

#Region "Списки размещения заявления по очередям"

        ''' <summary>
        ''' Distribute items for standard and physical folders, 12 in all. The builder list adds the
        ''' 10_x and 44_x families for 20 items.
        ''' </summary>
        Private Shared DistributeMenuLstMng As String() = New String() {"Distribute1", "Distribute2", _
                                                                        "Distribute3_1", "Distribute3_2", "Distribute3_3", "Distribute3_4", _
                                                                        "Distribute41", "Distribute42", _
                                                                        "Distribute43_1", "Distribute43_2", "Distribute43_3", "Distribute43_4"}
        Private Shared DistributeMenuLstMngBuild As String() = New String() {"Distribute1", "Distribute2", _
                                                                             "Distribute10_1", "Distribute10_2", "Distribute10_3", "Distribute10_4", _
                                                                             "Distribute3_1", "Distribute3_2", "Distribute3_3", "Distribute3_4", _
                                                                             "Distribute41", "Distribute42", _
                                                                             "Distribute43_1", "Distribute43_2", "Distribute43_3", "Distribute43_4", _
                                                                             "Distribute44_1", "Distribute44_2", "Distribute44_3", "Distribute44_4"}
        Private Shared DistributeMenuItems As String() = New String() {"Distribute1", "Distribute2", _
                                                                        "Distribute3_1", "Distribute3_2", "Distribute3_3", "Distribute3_4"}


        ''' <summary>
        ''' NewClaimItemsBasic and NewClaimItemsBuilder line up index for index with
        ''' CreateNewClaimIDs and CreateNewClaimIDsBuild, so both members of each pair must be
        ''' changed together.
        ''' </summary>
        Public Shared NewClaimItemsBasic As String() = New String() _
        {"NewClaim1", "NewClaim2", "NewClaim3_1", "NewClaim3_2", "NewClaim3_3", "NewClaim3_4", "NewClaim41", "NewClaim42", "NewClaim43_1", "NewClaim43_2", "NewClaim43_3", "NewClaim43_4"}
        Public Shared NewClaimItemsBuilder As String() = New String() _
        {"NewClaim1", "NewClaim2", "NewClaim10_1", "NewClaim10_2", "NewClaim10_3", "NewClaim10_4", "NewClaim3_1", "NewClaim3_2", "NewClaim3_3", "NewClaim3_4", "NewClaim41", "NewClaim42", "NewClaim43_1", "NewClaim43_2", "NewClaim43_3", "NewClaim43_4", "NewClaim44_1", "NewClaim44_2", "NewClaim44_3", "NewClaim44_4"}
        Public Shared NewClaimItemsShort As String() = New String() _
        {"NewClaim1", "NewClaim2", "NewClaim3_1", "NewClaim3_2", "NewClaim3_3", "NewClaim3_4"}

#End Region

        ''' <summary>
        ''' Import items by folder kind. Unlike the other getters, physical folders get their own
        ''' six-item list here instead of sharing the standard one.
        ''' </summary>
        Private Shared ImportIntoQueueLstMng As String() = New String() {"Import1", "Import2", _
                                                                          "Import3_1", "Import3_2", "Import3_3", "Import3_4", _
                                                                          "Import41", "Import42", _
                                                                          "Import43_1", "Import43_2", "Import43_3", "Import43_4"}
        Private Shared ImportIntoQueueLstMngBuild As String() = New String() {"Import1", "Import2", _
                                                                              "Import10_1", "Import10_2", "Import10_3", "Import10_4", _
                                                                              "Import3_1", "Import3_2", "Import3_3", "Import3_4", _
                                                                              "Import41", "Import42", _
                                                                              "Import43_1", "Import43_2", "Import43_3", "Import43_4", _
                                                                              "Import44_1", "Import44_2", "Import44_3", "Import44_4"}
        Private Shared ImportIntoQueueLstSpouseFolder As String() = New String() {"Import1", "Import2", _
                                                                          "Import3_1", "Import3_2", "Import3_3", "Import3_4"}

#Region "Позволяют определить пункт меню по id очереди"

        ''' <summary>
        ''' Each row is a pair in the same form as the first two arguments passed to
        ''' CreditorQueueName2 in the comparer. For example, row 2, {3, 1}, matches "NewClaim3_1" at
        ''' index 2 of NewClaimItemsBasic.
        ''' </summary>
        Private Shared CreateNewClaimIDs As Byte(,) = New Byte(,) _
        {{1, 1}, {2, 1}, {3, 1}, {3, 2}, {3, 3}, {3, 4}, {41, 1}, {42, 1}, {43, 1}, {43, 2}, {43, 3}, {43, 4}}
        'NewClaim1, NewClaim2, NewClaim3_1, NewClaim3_2, NewClaim3_3, NewClaim3_4, NewClaim41, NewClaim42, NewClaim43_1, NewClaim43_2, NewClaim43_3, NewClaim43_4
        Private Shared CreateNewClaimIDsBuild As Byte(,) = New Byte(,) _
        {{1, 1}, {2, 1}, {10, 1}, {10, 2}, {10, 3}, {10, 4}, {3, 1}, {3, 2}, {3, 3}, {3, 4}, {41, 1}, {42, 1}, {43, 1}, {43, 2}, {43, 3}, {43, 4}, {44, 1}, {44, 2}, {44, 3}, {44, 4}}
        'NewClaim1, NewClaim2, NewClaim10_1, NewClaim10_2, NewClaim10_3, NewClaim10_4, NewClaim3_1, NewClaim3_2, NewClaim3_3, NewClaim3_4, NewClaim41, NewClaim42, NewClaim43_1, NewClaim43_2, NewClaim43_3, NewClaim43_4, NewClaim44_1 ,NewClaim44_2 ,NewClaim44_3 ,NewClaim44_4
        Private Shared CreateNewClaimIDsSpouseFolder As Byte(,) = New Byte(,) _
        {{1, 1}, {2, 1}, {3, 1}, {3, 2}, {3, 3}, {3, 4}}

        ''' <summary>
        ''' Returns the id table for the folder kind. Standard and Physical share one table, and any
        ''' other kind gives Nothing, which callers must handle. The shared array itself is
        ''' returned, so changes made by a caller are seen by every other caller.
        ''' </summary>
        Public Shared Function GetQueueKeys(ByVal FolderTypeCode As ReportKind) As Byte(,)
            Dim currentQueueCodeAvailableClaim As Byte(,)
            Select Case FolderTypeCode
                Case ReportKind.Standart, ReportKind.Physical
                    currentQueueCodeAvailableClaim = CreateNewClaimIDs
                Case ReportKind.Builder
                    currentQueueCodeAvailableClaim = CreateNewClaimIDsBuild
                Case Else
                    currentQueueCodeAvailableClaim = Nothing
            End Select
            Return currentQueueCodeAvailableClaim
        End Function

        ''' <summary>
        ''' Returns the new-claim item keys that line up with GetQueueKeys for the same kind. It
        ''' also returns Nothing for kinds other than Standart, Physical and Builder.
        ''' </summary>
        Public Shared Function GetNewClaimItems(ByVal FolderTypeCode As ReportKind) As String()
            Dim currentQueueCodeAvailableClaim As String()
            Select Case FolderTypeCode
                Case ReportKind.Standart, ReportKind.Physical
                    currentQueueCodeAvailableClaim = NewClaimItemsBasic
                Case ReportKind.Builder
                    currentQueueCodeAvailableClaim = NewClaimItemsBuilder
                Case Else
                    currentQueueCodeAvailableClaim = Nothing
            End Select
            Return currentQueueCodeAvailableClaim
        End Function

#End Region

        ''' <summary>
        ''' Standard and physical folders get the same 12-item distribute list, builders the 20-item
        ''' one, and other kinds Nothing.
        ''' </summary>
        Public Shared Function GetDistributeItems(ByVal FolderTypeCode As ReportKind) As String()
            Dim dstrArr As String()
            Select Case FolderTypeCode
                Case ReportKind.Standart, ReportKind.Physical
                    dstrArr = DistributeMenuLstMng
                Case ReportKind.Builder
                    dstrArr = DistributeMenuLstMngBuild
                Case Else
                    dstrArr = Nothing
            End Select
            Return dstrArr
        End Function

        ''' <summary>
        ''' Each of the three known kinds gets its own import list, and other kinds get Nothing.
        ''' </summary>
        Public Shared Function GetImportItems(ByVal FolderTypeCode As ReportKind) As String()
            Dim dstrArr As String()
            Select Case FolderTypeCode
                Case ReportKind.Standart
                    dstrArr = ImportIntoQueueLstMng
                Case ReportKind.Builder
                    dstrArr = ImportIntoQueueLstMngBuild
                Case ReportKind.Physical
                    dstrArr = ImportIntoQueueLstSpouseFolder
                Case Else
                    dstrArr = Nothing
            End Select
            Return dstrArr
        End Function

        ''' <summary>
        ''' Command keys for moving claims between pawns, penalties, parts and queues. Each value
        ''' equals its constant name, so keys can be matched as plain strings.
        ''' </summary>
        Public Const MoveClaimToPawns As String = "MoveClaimToPawns"
        Public Const MoveClaimFromPawns As String = "MoveClaimFromPawns"

        Public Const MoveClaimToPenalties As String = "MoveClaimToPenalties"
        Public Const MoveDraftToOtherQueue As String = "MoveDraftToOtherQueue"
        Public Const MoveClaimWithoutReasonMenu As String = "MoveClaimWithoutReasonMenu"

        Public Const MoveClaimToFirstQueue As String = "MoveClaimToFirstQueue"
        Public Const MoveClaimToSecondQueue As String = "MoveClaimToSecondQueue"
        Public Const MoveClaimToThirdQueue As String = "MoveClaimToThirdQueue"
        Public Const MoveClaimToFourthQueue As String = "MoveClaimToFourthQueue"

        Public Const MoveClaimToOtherPart As String = "MoveClaimToOtherPart"
        Public Const MoveClaimWithReasonMenu As String = "MoveClaimWithReasonMenu"
        Public Const MoveClaimToOtherQueueWithReason As String = "MoveClaimToOtherQueueWithReason"
        Public Const SetClaimGroup As String = "SetClaimGroup"
        Public Const CreditorProps As String = "CreditorProps"
        Public Const DelCreditor As String = "DelCreditor"
        Public Const CreditorCard As String = "CreditorCard"

        Public Const CheckRegistry As String = "CheckRegistry"

        Public Const ImportAllQueues As String = "ImportAllQueues"

        Public Const RegistryReportForAU As String = "RegistryReportForAU"
        Public Const ExportExcelHistoryList As String = "ExportExcelHistoryList"
        Public Const ExportExcelCreditorList As String = "ExportExcelCreditorList"

        Public Const DistributeMenu As String = "DistributeMenu"
        Public Const NewClaimMenu As String = "NewClaimMenu"
        Public Const ImportMenu As String = "ImportMenu"

        Public Const OpenEfrsbDemandPropsForCreditorStatement As String = "OpenEfrsbDemandPropsForCreditorStatement"
    End Class

End Namespace
