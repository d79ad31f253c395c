' Hosts lightweight GFControlClass children on one double-buffered panel and routes all input and
' painting to them, since the children are not real window controls. Mouse events go through a
' cancellable Preview event, then to children in reverse sorted order until one returns True;
' painting walks the same sorted list forward. A 10 ms timer, running only while the panel has
' focus, polls key states to synthesize KeyDown/KeyUp. PrevHoverControl and PrevFocusedCtrl carry
' hover, press-capture and focus state between events, and ThreadLock serialises most handlers.
Imports System.Drawing.Color
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D

Public Class GFControlContainer
    Inherits System.Windows.Forms.Panel
    Public ChildControls As New List(Of GFControlClass)


    ''' <summary>
    ''' Sets the child's parent, hooks its focus notification and applies DPI scaling before adding
    ''' it, so the child is fully set up when it first appears in a sort, paint or hit test.
    ''' </summary>
    Public Sub AddControl(ByVal Ctrl As GFControlClass)
        SyncLock ThreadLock
            Ctrl.ParentControl = Me
            Ctrl.addControl_Created()
            AddHandler Ctrl.GotFocus, AddressOf Me.GotFocus_Handler

            If ManageDPI Then
                Ctrl.ManageDPI = True
                Ctrl.addControl_ScaleByDPI(False)
            End If

            ChildControls.Add(Ctrl)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Clearing ParentControl is what the hover checks in the mouse handlers look for to drop a
    ''' stale PrevHoverControl reference to a removed child.
    ''' </summary>
    Public Sub RemoveControl(ByVal Ctrl As GFControlClass)
        SyncLock ThreadLock
            ChildControls.Remove(Ctrl)
            Ctrl.ParentControl = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Moves real window focus to the panel, then clears HasFocus on the previous child, so at most
    ''' one child stays marked focused. A repeat notification from the same child returns early and
    ''' changes nothing. A previous child whose ParentControl is Nothing has been removed, so it is
    ''' left alone.
    ''' </summary>
    Private Sub GotFocus_Handler(ByVal sender As Object)
        Me.Focus()

        If sender Is PrevFocusedCtrl Then
            Exit Sub
        End If

        If PrevFocusedCtrl IsNot Nothing Then
            If PrevFocusedCtrl.ParentControl IsNot Nothing Then
                PrevFocusedCtrl.HasFocus = False
            End If
        End If
        PrevFocusedCtrl = CType(sender, GFControlClass)
    End Sub

    ''' <summary>
    ''' Only a Form owner is hooked. Its key events then reach the children through the same
    ''' handlers the polling timer calls.
    ''' </summary>
    Public Sub SetOwner(ByVal Owner As Object)
        If TypeOf Owner Is Form Then
            Dim TmpForm As Form = CType(Owner, Form)
            AddHandler TmpForm.KeyDown, AddressOf GFControlContainer_KeyDown
            AddHandler TmpForm.KeyUp, AddressOf GFControlContainer_KeyUp
        End If
    End Sub



#Region "Mouse control"
    Public MouseEventX As Integer
    Public MouseEventY As Integer
    Private PrevMouseX As Integer
    Private PrevMouseY As Integer
    Private MouseDownButton As MouseButtons
    Private ThreadLock As New Object
    Private PrevHoverControl As GFControlClass
    Public ManageDPI As Boolean = True

#Region "Tooltips"
    Private ToolTipWaitTime As Integer = 1500
    Private ToolTip As New ToolTip
#End Region

    Private PrevFocusedCtrl As GFControlClass

    ''' <summary>
    ''' Builds the key argument passed to Click and DoubleClick from the last pressed mouse button
    ''' plus live modifier state. The high bit of GetAsyncKeyState means the key is down now, and
    ''' 65536 and 131072 are the Keys.Shift and Keys.Control flag values. For example, Shift held
    ''' with a left press gives Keys.LButton Or Keys.Shift. Any other button gives Keys.None, which
    ''' drops the modifiers.
    ''' </summary>
    Private Function GetKeyEventArgs() As KeyEventArgs
        Dim ModKey As Integer
        If (GetAsyncKeyState(VK_SHIFT) And &H8000) <> 0 Then ModKey += 65536
        If (GetAsyncKeyState(VK_CONTROL) And &H8000) <> 0 Then ModKey += 131072
        If MouseDownButton = Windows.Forms.MouseButtons.Left Then
            Return New KeyEventArgs(Keys.LButton Or ModKey)
        ElseIf MouseDownButton = Windows.Forms.MouseButtons.Right Then
            Return New KeyEventArgs(Keys.RButton Or ModKey)
        End If
        Return New KeyEventArgs(Keys.None)
    End Function

#Region "Mouse events handlers"
    ''' <summary>
    ''' Children are tried from the end of the sorted list, which is the one painted last and so on
    ''' top. The first child that returns True consumes the click. The position used is the one
    ''' recorded by the last MouseMove, because Click carries no coordinates.
    ''' </summary>
    Private Sub GFControlContainer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        SyncLock ThreadLock
            ChildControls.Sort()
            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls(i)
                If Ctrl.Visible AndAlso Ctrl.Global_Click(Me, PrevMouseX, PrevMouseY, GetKeyEventArgs()) Then
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub

    Public Event Preview_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs, ByRef Cancel As Boolean)
    ''' <summary>
    ''' MouseEventX/Y are stored even when a Preview handler cancels. MouseDownButton is stored only
    ''' when the press is not cancelled.
    ''' </summary>
    Private Sub GFControlContainer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        SyncLock ThreadLock
            MouseEventX = e.X
            MouseEventY = e.Y

            Dim TmpCancel As Boolean = False
            RaiseEvent Preview_MouseDown(sender, e, TmpCancel)
            If TmpCancel Then
                Exit Sub
            End If

            MouseDownButton = e.Button
            ChildControls.Sort()
            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls(i)
                If Ctrl.Visible AndAlso Ctrl.Global_MouseDown(Me, e) Then
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub

    Public Event Preview_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByRef Cancel As Boolean)
    ''' <summary>
    ''' Hover tracking works like this. A child still handling a press keeps receiving moves even
    ''' outside its Rect, which acts as a capture. Otherwise the topmost visible child whose Rect
    ''' contains the point is asked which control it hovers. A change of hovered control sends
    ''' MouseLeave to the old one and sets the new one's tooltip. If no child claims the point, the
    ''' hover is cleared and the tooltip text is emptied.
    ''' </summary>
    Private Sub GFControlContainer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        SyncLock ThreadLock
            MouseEventX = e.X
            MouseEventY = e.Y
            Dim TmpCancel As Boolean = False
            RaiseEvent Preview_MouseMove(sender, e, TmpCancel)
            If TmpCancel Then
                Exit Sub
            End If

            PrevMouseX = e.X
            PrevMouseY = e.Y

            'Remove Previous Hover Control if triggered removecontrol
            If PrevHoverControl IsNot Nothing Then
                If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
            End If

            'If Mouse was clicked over control and dragged cursor out of the control
            If PrevHoverControl IsNot Nothing AndAlso PrevHoverControl.HandlingMouseDown Then
                PrevHoverControl.Handler_MouseMove(Me, e)
                Exit Sub
            End If

            ChildControls.Sort()

            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls(i)

                If Ctrl.Visible AndAlso Ctrl.Rect.Contains(e.X, e.Y) Then

                    'Remove Previous Hover Control if triggered removecontrol
                    If PrevHoverControl IsNot Nothing Then
                        ' Global_MouseLeave or earlier calls may have removed the control, so the
                        ' check is repeated before the reference is passed on.
                        If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
                    End If

                    Dim HoveredControl As GFControlClass = Ctrl.Global_MouseMove(Me, e, PrevHoverControl)
                    If HoveredControl IsNot Nothing Then
                        If Not (HoveredControl Is PrevHoverControl) AndAlso PrevHoverControl IsNot Nothing Then
                            PrevHoverControl.Global_MouseLeave(Me, Nothing)
                        End If
                        If Not (HoveredControl Is PrevHoverControl) Then
                            PrevHoverControl = HoveredControl
                            PrevHoverControl.SetToolTip(Me, ToolTip)
                        End If
                        Exit Sub
                    End If
                End If
            Next

            If PrevHoverControl IsNot Nothing Then
                PrevHoverControl.Global_MouseLeave(Me, Nothing)
            End If

            PrevHoverControl = Nothing
            ToolTip.SetToolTip(Me, "")
        End SyncLock
    End Sub

    Public Event Preview_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs, ByRef Cancel As Boolean)
    ''' <summary>
    ''' A child capturing the press gets the release wherever it happens and has its capture flag
    ''' cleared. Otherwise the release goes to the topmost visible child that accepts it.
    ''' </summary>
    Private Sub GFControlContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        SyncLock ThreadLock
            MouseEventX = e.X
            MouseEventY = e.Y

            Dim TmpCancel As Boolean = False
            RaiseEvent Preview_MouseUp(sender, e, TmpCancel)
            If TmpCancel Then
                Exit Sub
            End If


            Dim HoveredControl As GFControlClass = Nothing

            'Remove Previous Hover Control if triggered removecontrol
            If PrevHoverControl IsNot Nothing Then
                If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
            End If

            'If Mouse was clicked over control and dragged cursor out of the control
            If PrevHoverControl IsNot Nothing AndAlso PrevHoverControl.HandlingMouseDown Then
                PrevHoverControl.Handler_MouseUp(Me, e)
                PrevHoverControl.HandlingMouseDown = False
                HoveredControl = PrevHoverControl
                Exit Sub
            End If

            ChildControls.Sort()
            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls(i)
                If Not (Ctrl Is HoveredControl) AndAlso Ctrl.Visible AndAlso Ctrl.Global_MouseUp(Me, e) Then
                    Exit Sub
                End If
            Next

        End SyncLock
    End Sub

    ''' <summary>
    ''' Leaving the panel ends any hover so the child can reset its hover look. Unlike the other
    ''' mouse handlers, this one does not take ThreadLock.
    ''' </summary>
    Private Sub GFControlContainer_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        'Remove Previous Hover Control if triggered removecontrol
        If PrevHoverControl IsNot Nothing Then
            If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
        End If

        If PrevHoverControl IsNot Nothing Then
            PrevHoverControl.Global_MouseLeave(Me, e)
            PrevHoverControl = Nothing
        End If
    End Sub

#End Region

#Region "Keyboard events handlers"
    Public Event Preview_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    ''' <summary>
    ''' Keys go to children in list order without sorting, and the first result other than False
    ''' stops propagation. Preview_KeyDown is always raised first, and nothing there can cancel
    ''' delivery.
    ''' </summary>
    Public Sub GFControlContainer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        SyncLock ThreadLock
            RaiseEvent Preview_KeyDown(Me, e)
            For Each Ctrl As GFControlClass In ChildControls
                If Ctrl.Global_KeyDown(Me, e) <> GFControlClass.KeyboardEvent_Result.False Then
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub

    Public Event Preview_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Sub GFControlContainer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        SyncLock ThreadLock
            RaiseEvent Preview_KeyUp(Me, e)
            For Each Ctrl As GFControlClass In ChildControls
                If Ctrl.Global_KeyUp(Me, e) <> GFControlClass.KeyboardEvent_Result.False Then
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub

#End Region

    Public Event Post_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
    Public Event PaintException(ByVal Ex As Exception)
    ''' <summary>
    ''' The background brush is recreated only when BackColor's ARGB value changes. Clipping is
    ''' reset after each child so one child's clip cannot hide the next. An exception stops painting
    ''' the remaining children and is reported through PaintException, but Post_Paint is still
    ''' raised, so overlays are drawn over whatever children were painted.
    ''' </summary>
    Private Sub GFControlContainer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        SyncLock ThreadLock
            ChildControls.Sort()
            If BackBrush.Color.ToArgb <> Me.BackColor.ToArgb Then
                BackBrush.Dispose()
                BackBrush = New SolidBrush(Me.BackColor)
            End If
            e.Graphics.FillRectangle(BackBrush, Me.ClientRectangle)
            Try
                For Each Ctrl As GFControlClass In ChildControls
                    Ctrl.Global_Paint(Me, e)
                    e.Graphics.ResetClip()
                Next
            Catch ex As Exception
                RaiseEvent PaintException(ex)
            End Try

            RaiseEvent Post_Paint(sender, e)
        End SyncLock
    End Sub
#End Region

    ''' <summary>
    ''' wKeys holds every Keys enumeration value, which is the set the polling timer scans. The
    ''' timer starts disabled and is turned on by GotFocus.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.DoubleBuffered = True

        wKeys = CType(System.Enum.GetValues(GetType(System.Windows.Forms.Keys)), Integer())
        KeyDownTimer.Interval = 10
        KeyDownTimer.Enabled = False
        ToolTip.ReshowDelay = 500
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        Me.UpdateStyles()
    End Sub

    Public Declare Function GetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Int32) As UInt16
    Const VK_SHIFT As Integer = &H10
    Const VK_CONTROL As Integer = &H11
#Region "KeyDown Timer"
    Private WithEvents KeyDownTimer As New Timer
    ''' <summary>
    ''' Indexed by virtual-key code. The tick loop only reads codes below 255, which stays inside
    ''' this array.
    ''' </summary>
    Private PrevKeyState() As Boolean = New Boolean(WM_KEYDOWN - 1) {}
    Private wKeys() As Integer
    Private Sub GFControlContainer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        KeyDownTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Besides stopping key polling, losing focus ends any press a child is still capturing by
    ''' sending it MouseUp with no event data, so it is not left stuck in a pressed state.
    ''' </summary>
    Private Sub GFControlContainer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        KeyDownTimer.Enabled = False

        'Remove Previous Hover Control if triggered removecontrol
        If PrevHoverControl IsNot Nothing Then
            If PrevHoverControl.ParentControl Is Nothing Then PrevHoverControl = Nothing
        End If

        'If Mouse was clicked over control and dragged cursor out of the control
        If PrevHoverControl IsNot Nothing AndAlso PrevHoverControl.HandlingMouseDown Then
            PrevHoverControl.Handler_MouseUp(Me, Nothing)
            PrevHoverControl.HandlingMouseDown = False
        End If
    End Sub
    ''' <summary>
    ''' Edge detection turns polled state into events. Pressing A (code 65) fires KeyDown on the
    ''' first tick that sees the high bit set and records True. Later ticks while A is held fire
    ''' nothing. The first tick after release fires KeyUp. Codes up to and including RButton, which
    ''' are mouse buttons, are skipped.
    ''' </summary>
    Private Sub KeyDownTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyDownTimer.Tick
        For Each i As Integer In wKeys
            If i > Keys.RButton And i < 255 Then
                Dim state As UInt16 = GetAsyncKeyState(i)

                If (state And &H8000) <> 0 Then
                    If Not PrevKeyState(i) Then
                        Dim ke As KeyEventArgs = New KeyEventArgs(CType(i, Keys))
                        GFControlContainer_KeyDown(Me, ke)
                        PrevKeyState(i) = True
                    End If
                Else
                    If PrevKeyState(i) Then
                        Dim ke As KeyEventArgs = New KeyEventArgs(CType(i, Keys))
                        GFControlContainer_KeyUp(Me, ke)
                        PrevKeyState(i) = False
                    End If
                End If
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Mirrors Click, with the same topmost-first order and last recorded mouse position.
    ''' </summary>
    Private Sub GFControlContainer_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        SyncLock ThreadLock
            ChildControls.Sort()
            For i As Integer = ChildControls.Count - 1 To 0 Step -1
                Dim Ctrl As GFControlClass = ChildControls(i)
                If Ctrl.Visible AndAlso Ctrl.Global_DoubleClick(Me, PrevMouseX, PrevMouseY, GetKeyEventArgs()) Then
                    Exit Sub
                End If
            Next
        End SyncLock
    End Sub

    Private BackBrush As New SolidBrush(Color.White)


    Const WM_KEYDOWN = &H100
    Const WM_KEYUP = &H101
    ''' <summary>
    ''' Command keys such as arrows or Tab may never reach normal key events. Here each WM_KEYDOWN's
    ''' WParam is raised as the public KeyDown, and a handler that sets Handled consumes the
    ''' message. If building or raising the event throws, the message goes to the base handling
    ''' instead.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If (msg.Msg = WM_KEYDOWN) Then

            Try
                Dim e As KeyEventArgs = New KeyEventArgs(CType(CInt(msg.WParam), Keys))
                RaiseEvent KeyDown(Me, e)

                If e.Handled Then Return True
            Catch ex As Exception
                Return MyBase.ProcessCmdKey(msg, keyData)
            End Try
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
