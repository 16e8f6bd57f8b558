Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives

''' <summary>
''' WPF popup kept at its PlacementTarget while the WinForms main form moves. It closes when the
''' form deactivates, the target hides, or the popup leaves the screen.
''' </summary>
Public Class StickyPopup
    Inherits Popup

    Private mMainForm As System.Windows.Forms.Form
    Private mScreen As System.Windows.Forms.Screen
    Private mPopupChild As FrameworkElement
    Private mIsRepositioning As Boolean

#Region "Functionality"

    Private Sub StickyPopup_Loaded() Handles MyBase.Loaded
        '' get main window to subscribe to move and size events 
        Me.AllowsTransparency = True
        mMainForm = OBVEVO.Common.GAppContext.Instance.MainForm
        ' The screen is captured once at load, and later bounds checks keep using it even if
        ' the form moves to another monitor.
        mScreen = System.Windows.Forms.Screen.FromHandle(mMainForm.Handle)

        '' if popup has been initialized with a valid PlacementTarget, 
        '' subscribe to appropriate events and retrieve popup child. 
        If Me.PlacementTarget IsNot Nothing Then
            '' if the placement target is hidden (i.e. the target is within another popup 
            '' control such as a MenuItem) the popup will not respond to visibility changes. 
            '' we may need to refer this to the PlacementTarget.Parent.IsVisible property. 
            AddHandler Me.PlacementTarget.IsVisibleChanged, AddressOf Target_IsVisibleChanged

            '' handle visibility changes 
            HandleVisibility()

            '' this assumes the Idle approach: 
            AddHandler System.Windows.Forms.Application.Idle, AddressOf Application_Idle
        End If
    End Sub

    Private Sub Application_Idle(sender As Object, e As EventArgs)
        '' here we will always update the popup's position, we do not 
        '' need to investigate the exact cause to resolve this. 
        RepositionPopup()
        '' only respond to the first Application.Idle event 
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Application_Idle
    End Sub

    Private Sub Target_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        '' see if we need to subscribe/unsubscribe from the MainWindow events 
        HandleVisibility()
        '' update the popup position (via idle event, as appropriate) 
        RepositionPopup()
    End Sub

    Private Sub MainWindow_Move(sender As Object, e As EventArgs)
        '' update the popup position and close it if it is no longer in screen bounds 
        UpdatePosition()
    End Sub

    Private Sub MainWindow_Click(sender As Object, e As EventArgs)
        Me.IsOpen = False
        ' Clearing the flag lets the next activation reposition and reopen the popup.
        mIsRepositioning = False
    End Sub

    Private Sub MainWindow_Activated(sender As Object, e As EventArgs)
        ' The flag makes later activations do nothing until a deactivation clears it.
        If Not mIsRepositioning Then
            mIsRepositioning = True
            RepositionPopup()
        End If
    End Sub

    Private Sub HandleVisibility()
        If Me.PlacementTarget.IsVisible Then '' if visible 
            ' DirectCast throws if Child is not a FrameworkElement. A Nothing child skips
            ' subscribing.
            mPopupChild = DirectCast(Me.Child, FrameworkElement)
            If mPopupChild IsNot Nothing Then
                '' subscribe to the appropriate events for updating popup placement 
                AddHandler mMainForm.LocationChanged, AddressOf MainWindow_Move
                AddHandler mMainForm.Activated, AddressOf MainWindow_Activated
                AddHandler mMainForm.Deactivate, AddressOf MainWindow_Click
            End If
        Else '' placement target is invisible 
            '' unsubscribe from events for updating popup placement 
            RemoveHandler mMainForm.LocationChanged, AddressOf MainWindow_Move
            RemoveHandler mMainForm.Activated, AddressOf Me.MainWindow_Activated
            RemoveHandler mMainForm.Deactivate, AddressOf MainWindow_Click
        End If
    End Sub

    Private Sub RepositionPopup()
        '' if target is visible we can reposition the popup if necessary. 
        '' otherwise we know it's invisible and we don't need to be open 
        If Me.PlacementTarget.IsVisible Then
            UpdatePosition()
        Else
            Me.IsOpen = False
        End If
    End Sub

    Private Sub UpdatePosition()
        If mPopupChild IsNot Nothing Then
            '' rather than work out exact math to do all the calculations by hand, I 
            '' found this useful technique for updating the popup's location from 
            '' this StackOverflow article:  
            '' 
            '' http://stackoverflow.com/questions/766909/wpf-popup-is-not-hidden-while-scrolling-container 
            Me.HorizontalOffset += 1
            Me.HorizontalOffset -= 1
            Me.IsOpen = True


            Dim l As System.Windows.Point = mPopupChild.PointToScreen(New System.Windows.Point(0, 0))
            Dim r As System.Windows.Point = mPopupChild.PointToScreen(New System.Windows.Point(mPopupChild.ActualWidth, mPopupChild.ActualHeight))

            '' check the bounds and close if necessary 
            If l.X > mScreen.Bounds.Left AndAlso l.Y > mScreen.Bounds.Top AndAlso r.X < mScreen.Bounds.Right AndAlso r.Y < mScreen.Bounds.Bottom Then
            Else
                Me.IsOpen = False
            End If
        End If
    End Sub

#End Region

End Class
