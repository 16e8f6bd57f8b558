' Builds SmartUI toolbar items from an array of Action descriptors and keeps their visibility and
' checked state in step with a view's controller. SetUpToolBar stores the view in the toolbar's
' Tag, and each item stores its Action in its own Tag. The click handler reads both back to call
' DoCommand with the action's Command. The item class is chosen from ActionType, plus IsAdd for
' ActionToolbar, and nested menus are filled recursively through CreateSubItems. The item tree is
' refreshed after each click and whenever the view's state raises the "CurrentItemChanged_ToolBar"
' key, and items whose command is disabled are hidden.
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.MenuBar
Imports OBVEVO.Common
Imports OBVEVO.UIBase.StyleHelper

Public Class ToolBarHelper

    ''' <summary>
    ''' Returns at once when actions is Nothing. view.State must be a BaseState or the cast throws.
    ''' Every call adds another StateChanged handler, so setting up twice for the same state
    ''' subscribes twice.
    ''' </summary>
    Public Shared Sub SetUpToolBar(toolBar As SmartToolBar, actions As Action(), view As IView, imageResurces As Type)
        If IsNothing(actions) Then Return
        ApplyStyleHooks(toolBar)
        ' ToolBar_Callback recovers the view from this Tag through the clicked item's
        ' ParentSmartControl.
        toolBar.Tag = view
        AddHandler CType(view.State, BaseState).StateChanged, AddressOf ToolBarState_StateChanged
        For i As Integer = 0 To actions.Length - 1
            Dim action = actions(i)

            Dim si As SmartItem = Nothing
            ' The Add variants apply only to an ActionToolbar with IsAdd and a matching
            ' ActionType. Every other combination goes to the generic CreateItem.
            If TypeOf action Is ActionToolbar AndAlso CType(action, ActionToolbar).IsAdd AndAlso action.ActionType = ActionTypes.DefaultAction Then

                si = CreateCustomToolAdd(CType(action, ActionToolbar), imageResurces)
            ElseIf TypeOf action Is ActionToolbar AndAlso CType(action, ActionToolbar).IsAdd AndAlso action.ActionType = ActionTypes.Menu Then
                si = CreateMenuAdd(action, imageResurces)
            ElseIf TypeOf action Is ActionToolbar AndAlso CType(action, ActionToolbar).IsAdd AndAlso action.ActionType = ActionTypes.MixedTool Then
                si = CreateMixedAdd(action, imageResurces)
            Else
                si = CreateItem(action, imageResurces)
            End If

            ' The ActionToolbar tooltip replaces whatever SetTextSettings put in ToolTipText.
            If TypeOf action Is ActionToolbar AndAlso Not si Is Nothing Then
                si.ToolTipText = CType(action, ActionToolbar).ToolTipText
            End If


            ' Action types that CreateItem does not handle yield Nothing and are left out.
            If Not si Is Nothing Then
                toolBar.Items.Add(si)
            End If
        Next

    End Sub

    Private Shared Function CreateCustomToolAdd(act As ActionToolbar, ByVal imageResources As Type) As SmartItem
        ' IsPrintPlus goes to the constructor. The shared CreateItem then sets the tag, key, text,
        ' image and click handler.
        Dim t As SmartItem = New CustomToolAdd(act.IsPrintPlus)
        Return CreateItem(t, act, imageResources)
    End Function


    Private Shared Function CreateMenuAdd(act As Action, ByVal imageResources As Type) As SmartItem
        Dim item = CreateItem(New CustomMenuAdd(), act, imageResources)
        ' PrSubAction must not be Nothing, because CreateSubItems reads its Length.
        CreateSubItems(item, act.PrSubAction, imageResources)
        Return item
    End Function

    Private Shared Function CreateMixedAdd(act As Action, ByVal imageResources As Type) As SmartItem
        Dim item = CreateItem(New CustomMixedAdd(), act, imageResources)
        CreateSubItems(item, act.PrSubAction, imageResources)
        Return item
    End Function


    ''' <summary>
    ''' Tag carries the Action, which both the click handler and the visibility refresh read back.
    ''' Key is set to the command.
    ''' </summary>
    Private Shared Function CreateItem(t As SmartItem, act As Action, ByVal imageResources As Type) As SmartItem
        t.Tag = act
        t.Key = act.Command

        SetTextSettings(t, act)

        t.Image = Common.ImageHelper.LoadImageFromResource(imageResources, act.ImageName)
        AddHandler t.Click, AddressOf ToolBar_Callback
        Return t

    End Function

    Private Shared Function CreateItem(action As Action, ByVal imageResources As Type) As SmartItem
        Dim si As SmartItem = Nothing
        ' Every case sets Tag so ChangeEnabledAndChecket can find the action. Separators get no
        ' Key and no click handler. Any other ActionType returns Nothing.
        Select Case action.ActionType
            Case ActionTypes.Empty
                si = New SeparatorTool()
                si.Tag = action

            Case ActionTypes.DefaultAction
                si = New CustomTool()
                si.Tag = action
                si.Key = action.Command
                SetTextSettings(si, action)
                si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                Dim t As SmartItem = si
                AddHandler t.Click, AddressOf ToolBar_Callback

            Case ActionTypes.Checked
                si = New CheckTool()
                si.Tag = action
                si.Key = action.Command
                SetTextSettings(si, action)
                si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                Dim t As SmartItem = si
                AddHandler t.Click, AddressOf ToolBar_Callback

            ' The title is set as Text directly rather than through SetTextSettings. Children come
            ' from the two-argument CreateSubItems, which keeps only DefaultAction sub-actions.
            Case ActionTypes.ComboBox
                si = New ComboBoxTool()
                si.Tag = action
                si.Key = action.Command
                si.Text = action.Title
                si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                si.FitWidthToLayout = True
                si.FitHeightToLayout = True
                Dim t As SmartItem = si
                AddHandler t.Click, AddressOf ToolBar_Callback
                CreateSubItems(si, action.PrSubAction)

            Case ActionTypes.Menu
                si = New CustomMenuTool()
                si.Tag = action
                si.Key = action.Command
                SetTextSettings(si, action)
                si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                Dim t As SmartItem = si
                AddHandler t.Click, AddressOf ToolBar_Callback
                CreateSubItems(si, action.PrSubAction, imageResources)


            Case ActionTypes.MixedTool
                si = New CustomMixedTool()
                si.Tag = action
                si.Key = action.Command
                SetTextSettings(si, action)
                si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                Dim t As SmartItem = si
                AddHandler t.Click, AddressOf ToolBar_Callback
                CreateSubItems(si, action.PrSubAction, imageResources)

            ' Text boxes get no child items.
            Case ActionTypes.TextBox
                si = New TextBoxTool()
                si.Tag = action
                si.Key = action.Command
                si.Text = action.Title
                si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)

                Dim t As SmartItem = si
                AddHandler t.Click, AddressOf ToolBar_Callback
        End Select
        Return si
    End Function

    Private Shared Sub SetTextSettings(t As SmartItem, act As Action)
        Dim flagActionToolBar As Boolean = TypeOf act Is ActionToolbar
        ' An ActionToolbar with IsVisibleText shows the title as text; any other action gets the
        ' title as its tooltip instead.
        If TypeOf act Is ActionToolbar AndAlso CType(act, ActionToolbar).IsVisibleText Then
            t.Text = act.Title
        Else
            t.ToolTipText = act.Title
        End If

        If (flagActionToolBar) Then
            ' The font style is applied only for ActionToolbar, starting from the item's current
            ' font.
            t.Font = New Font(t.Font, CType(act, ActionToolbar).FontStyle)
        End If
    End Sub


    Private Shared Sub ToolBar_Callback(ByVal sender As Object, ByVal e As SmartItemClickEventArgs)
        ' Clicks on items whose control Tag is not an IView are ignored. The item's Tag must be an
        ' Action, or the CType throws.
        Dim view As IView = TryCast(e.Item.ParentSmartControl.Tag, IView)
        If view Is Nothing Then Return
        view.Controller.DoCommand(CType(e.Item.Tag, Action).Command)

        If Not e.Item Is Nothing Then
            ' After the command runs, the clicked item's parent is re-evaluated so its items
            ' reflect the controller's new state.
            ChangeEnabledAndChecket(e.Item.ParentItem, view)
        End If


    End Sub

    Private Shared Sub ToolBarState_StateChanged(ByVal sender As Object, ByVal e As StateChangedEventArgs)
        ' Only this key triggers a refresh. e.Args must be the SmartToolBar, otherwise TryCast
        ' yields Nothing and the overload returns early.
        If e.Key = "CurrentItemChanged_ToolBar" Then
            Dim state As IState = TryCast(sender, IState)
            ChangeEnabledAndChecket(TryCast(e.Args, SmartToolBar), state.View)
        End If
    End Sub

    Public Shared Sub ChangeEnabledAndChecket(toolBar As SmartToolBar, view As IView)
        If (toolBar Is Nothing) Then Return
        ChangeEnabledAndChecket(toolBar.Items, view)
        ' Repaints the toolbar once all items have been updated.
        toolBar.Refresh(True)
    End Sub


    Public Shared Sub ChangeEnabledAndChecket(items As IEnumerable, view As IView)
        For Each item As SmartItem In items
            ' Visibility is the function overload's result. Only the children of visible items are
            ' walked here, so hidden branches keep their previous Visible values.
            item.Visible = ChangeEnabledAndChecket(item, view)

            If item.Visible Then
                ChangeEnabledAndChecket(item.Items, view)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns whether the item should show. An item without an Action in Tag always returns False.
    ''' Otherwise the result follows EnabledCommand, and CheckTool items also get their Checked
    ''' value. An enabled item with children is True only if at least one child returns True, so an
    ''' enabled menu whose three children are all disabled is hidden.
    ''' </summary>
    Public Shared Function ChangeEnabledAndChecket(item As SmartItem, view As IView) As Boolean
        Dim flag As Boolean = False
        If item Is Nothing Then Return flag
        Dim action As Action = TryCast(item.Tag, Action)

        If Not action Is Nothing Then
            flag = view.Controller.EnabledCommand(action.Command)
            Dim it As CheckTool = TryCast(item, CheckTool)
            If Not it Is Nothing Then
                it.Checked = view.Controller.CheckedCommand(action.Command)
            End If
        End If

        If Not flag Then Return flag
        If item.Items.Count > 0 Then
            flag = False
        End If

        For Each si As SmartItem In item.Items
            If ChangeEnabledAndChecket(si, view) Then
                flag = True
            End If
        Next
        Return flag
    End Function

    ''' <summary>
    ''' Builds menu children by ActionType, and Menu and MixedTool entries recurse into their own
    ''' PrSubAction. ComboBox and TextBox sub-actions are not created here. Each child uses the
    ''' title as both text and tooltip.
    ''' </summary>
    Private Shared Sub CreateSubItems(item As SmartItem, actions As Action(), imageResources As Type)
        For i As Integer = 0 To actions.Length - 1
            Dim action = actions(i)

            Dim si As SmartItem = Nothing
            Select Case action.ActionType
                Case ActionTypes.Empty
                    si = New SeparatorMenuItem()
                    si.Tag = action

                Case ActionTypes.DefaultAction
                    si = New MenuItem(action.Title)
                    si.Tag = action
                    si.ToolTipText = action.Title
                    si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                    AddHandler si.Click, AddressOf ToolBar_Callback

                Case ActionTypes.Checked
                    ' Passes the action's Grouped setting to the check item.
                    si = New CheckMenuItem(action.Title) With {.Grouped = action.Grouped}
                    si.Tag = action
                    si.ToolTipText = action.Title
                    si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                    AddHandler si.Click, AddressOf ToolBar_Callback

                Case ActionTypes.Menu
                    si = New PopupMenuItem(action.Title)
                    si.Tag = action
                    si.ToolTipText = action.Title
                    si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                    AddHandler si.Click, AddressOf ToolBar_Callback
                    CreateSubItems(si, action.PrSubAction, imageResources)

                Case ActionTypes.MixedTool
                    si = New Tool(action.Title)
                    si.Tag = action
                    si.ToolTipText = action.Title
                    si.Image = Common.ImageHelper.LoadImageFromResource(imageResources, action.ImageName)
                    AddHandler si.Click, AddressOf ToolBar_Callback
                    CreateSubItems(si, action.PrSubAction, imageResources)
            End Select

            If TypeOf action Is ActionToolbar AndAlso Not si Is Nothing Then
                ' The ActionToolbar font style is applied to each created child, starting from
                ' that child's font.
                si.Font = New Font(si.Font, CType(action, ActionToolbar).FontStyle)
            End If

            If Not si Is Nothing Then
                item.Items.Add(si)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills a combo box: only DefaultAction sub-actions become ComboBoxItem entries, each keyed by
    ''' its command, and the rest are skipped.
    ''' </summary>
    Private Shared Sub CreateSubItems(item As SmartItem, actions As Action())
        For i As Integer = 0 To actions.Length - 1
            Dim action = actions(i)

            Dim si As SmartItem = Nothing
            If action.ActionType = ActionTypes.DefaultAction Then
                si = New ComboBoxItem(action.Title)
                si.Tag = action
                si.Key = action.Command
                si.ToolTipText = action.Title
                Dim t As SmartItem = si
                AddHandler t.Click, AddressOf ToolBar_Callback
            End If

            If Not si Is Nothing Then
                item.Items.Add(si)
            End If
        Next
    End Sub

End Class
