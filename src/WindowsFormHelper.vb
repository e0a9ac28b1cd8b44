Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

''' <summary>
''' Offsets, deltas and parent position are Shared, so they describe one form at a time. Positioning
''' a second form overwrites them.
''' </summary>
Friend NotInheritable Class WindowsFormHelper
    Private Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    Friend Shared UseScreenCoordinates As Boolean
    Private Declare Auto Function SetParent Lib "user32.dll" _
        (ByVal hWndChild As Integer, _
         ByVal hWndNewParent As Integer) As Integer

    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, _
         ByRef lpRect As RECT) As Integer
    Private Shared xOff As Integer
    Private Shared yOff As Integer
    Private Shared ParentFullScreen As Boolean

    ''' <summary>
    ''' Each delta is the stored location minus the form's actual Left/Top. Adding it to Left/Top
    ''' gives the location in the stored frame.
    ''' </summary>
    Friend Shared TopDelta As Integer = 0
    Friend Shared LeftDelta As Integer = 0
    Friend Shared ParentTop As Integer = 0
    Friend Shared ParentLeft As Integer = 0
    Friend Shared DefaultTopOffset As Integer = 0
    Friend Shared DefaultLeftOffset As Integer = 0

    Public Shared Sub SetFormMode(ByRef ThisForm As System.Windows.Forms.Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, _
                                  ByVal Change As Boolean, ByVal FrmFloating As Boolean, _
                                  ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        '******************************************************************************************
        'SetFormMode
        '==========
        'Change the behavior of a Windows.Form Control
        '   Floating:     the form has no parent and uses screen coordinates
        '   NON-Floating: the form is parented to the Solid Edge application window
        'FrmLeft and FrmTop hold the stored location of the form.
        'When Change is set, the form changes between the two modes.
        '******************************************************************************************

        'Floating Form logic branch
        If FrmFloating Then
            'If the Change flag is set then Form is changing modes
            If Change Then
                'record the location before the form is detached from its parent
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
                'remove the current parent 
                Call SetParent(ThisForm.Handle.ToInt32(), 0)
            End If

            UseScreenCoordinates = True
            ' Only the width and height of this rectangle are used, to pull the form back on
            ' screen.
            Dim FormRECT As Rectangle = GetWindowRectangle(ThisForm.Handle.ToInt32)

            'make sure the form location is on a screen
            Call GetFormScreenPosition(FrmLeft, FrmTop, FormRECT)
            ThisForm.Location = New Point(FrmLeft, FrmTop)

            ' A floating form needs no correction for a parent's position.
            xOff = 0
            yOff = 0

            'END of FLOATING CASE
        ElseIf (SEAppl IsNot Nothing) Then
            Dim AppLeft As Integer
            Dim AppTop As Integer

            'get the top left of the application window in screen coordinates
            Call GetAppPosition(SEAppl, AppLeft, AppTop)
            ' Remembered so that GetCurrentLocation can tell a maximize or restore apart from a
            ' plain move.
            ParentFullScreen = (SEAppl.WindowState = 2) '2 = maximized

            'Record FORM location Top, Left
            If Change Then
                'this is the case for FLOATING to NONFLOATING
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top

            End If

            UseScreenCoordinates = False

            'start with attaching it to the parent
            Call SetParent(ThisForm.Handle.ToInt32(), SEAppl.hWnd)
            Dim FormRECT As Rectangle = GetWindowRectangle(ThisForm.Handle.ToInt32)

            'Overwrite the Form location if Form STARTUP location is NOT in the application window
            If Not Change Then

                ' The result is ignored. The call clamps FrmLeft/FrmTop into the application
                ' window or its screen, and leaves them unchanged for a minimized application.
                Call GetFormAppPosition(SEAppl, FormRECT, FrmLeft, FrmTop)

                'no stored location: use the default offsets
                If FrmLeft = 0 And FrmTop = 0 Then
                    ' (0,0) is treated as "never stored", so a form stored exactly at the parent's
                    ' corner also gets the defaults.
                    FrmLeft = DefaultLeftOffset
                    FrmTop = DefaultTopOffset

                End If
            End If

            'move form to the last recorded location
            ThisForm.Location = New Point(FrmLeft, FrmTop)

            'the distance from where the Form should be to where it is
            LeftDelta = -(ThisForm.Left - FrmLeft)
            ' Equals FrmTop - Top. Example: stored 100 but Top reads 108 gives TopDelta -8, so Top
            ' + TopDelta gives back 100.
            TopDelta = -(ThisForm.Top - FrmTop)

            ' Combines the delta with the parent's screen origin. GetCurrentLocation uses these
            ' when the parent is maximized or restored.
            xOff = -LeftDelta - AppLeft
            yOff = -TopDelta - AppTop

            ' Baseline for detecting later moves of the application window.
            ParentLeft = AppLeft
            ParentTop = AppTop

            If (Change) Then
                'place the form relative to the application window
                Dim NewTop As Integer = FrmTop + TopDelta
                Dim NewLeft As Integer = FrmLeft + LeftDelta

                ' The return value is ignored; only the clamped NewLeft/NewTop are used.
                Call GetFormAppPosition(SEAppl, FormRECT, NewLeft, NewTop)
                If NewLeft = 0 And NewTop = 0 Then
                    NewLeft = DefaultLeftOffset
                    NewTop = DefaultTopOffset

                End If

                ThisForm.Location = New Point(NewLeft, NewTop)

                ' Re-read after placing, so the stored location is what the form actually reports.
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If

            'END of NONFLOATING SUBROUTINE LOGIC
        End If

    End Sub

    Public Shared Sub RemoveFormFromParent(ByRef ThisForm As System.Windows.Forms.Form)
        'Set Parent to Zero so when the Parent terminates the Form does not follow
        If ThisForm IsNot Nothing Then Call SetParent(ThisForm.Handle.ToInt32(), 0)
    End Sub

    'GetCurrentLocation
    'get current form position in screen units
    'a NonFloating form follows the movement of the application window
    Public Shared Sub GetCurrentLocation(ByVal ThisForm As System.Windows.Forms.Form, _
                                         ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, _
                                         ByVal FrmFloating As Boolean, _
                                         ByRef FrmLeft As Integer, ByRef FrmTop As Integer)


        ' When not floating, SEAppl must not be Nothing, since its window rectangle is read.
        If Not FrmFloating Then

            'NonFloating case
            Dim MW_rect As Rectangle = GetWindowRectangle(SEAppl.hWnd)

            'how far the application window has moved since it was last recorded
            Dim MoveLeft As Integer = MW_rect.X - ParentLeft
            Dim MoveTop As Integer = MW_rect.Y - ParentTop

            'offset of the parent window to the screen
            Dim OffsetLeft As Integer = 0
            Dim OffsetTop As Integer = 0

            'If both are zero the parent window has not moved
            If MoveLeft <> 0 Or MoveTop <> 0 Then

                If ParentFullScreen = ((SEAppl.WindowState = 2)) Then
                    'the parent FullScreen state has NOT changed
                    LeftDelta -= MoveLeft
                    ' After this update, LeftDelta + MoveLeft equals the old LeftDelta, so the
                    ' point built below starts from the form's previous stored location.
                    TopDelta -= MoveTop

                ElseIf ((SEAppl.WindowState = 2)) Then
                    'Parent FullScreen state has changed to maximize
                    OffsetLeft = xOff
                    OffsetTop = yOff

                    ' Example: MW_rect.X = -8 and xOff = 10 give LeftDelta = -(-8 + 20) = -12.
                    LeftDelta = -(MW_rect.X + 2 * OffsetLeft)
                    TopDelta = -(MW_rect.Y + 2 * OffsetTop)
                    ParentFullScreen = True
                Else
                    'Window state changed from Maximize to Normal position
                    OffsetLeft = -xOff
                    OffsetTop = -yOff

                    LeftDelta = -(MW_rect.X + xOff)
                    TopDelta = -(MW_rect.Y + yOff)
                    ParentFullScreen = False
                End If
                'stable reference point

                ParentLeft = MW_rect.X
                ParentTop = MW_rect.Y

                Dim FrmPoint As Point = New Point(ThisForm.Left + LeftDelta + MoveLeft + OffsetLeft + 1, _
                                                  ThisForm.Top + TopDelta + MoveTop + OffsetTop)
                ThisForm.Location = FrmPoint
                'move back by one pixel so that the title bar is redrawn properly
                FrmPoint.X = FrmPoint.X - 1
                ThisForm.Location = FrmPoint

                ' Returned in the same frame that SetFormMode stores.
                FrmLeft = ThisForm.Left + LeftDelta
                FrmTop = ThisForm.Top + TopDelta
            Else

                'if the window has not moved, then just return the location
                FrmLeft = ThisForm.Left + LeftDelta
                FrmTop = ThisForm.Top + TopDelta

            End If

        Else
            'Floating instances: the form location is the screen location
            FrmLeft = ThisForm.Left
            FrmTop = ThisForm.Top

        End If
    End Sub

    'This uses Screen units not Screen client or client parent units
    Public Shared Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        Dim WinRect As RECT

        If (GetWindowRect(WinHandle, WinRect) = 0) Then
            ' Nothing for a Structure is an empty Rectangle, so a failed lookup reads as zero size
            ' at (0,0).
            Return Nothing
        Else
            ' A Win32 RECT holds edges, not sizes. Example: Left 100, Right 400 gives width 300.
            Return New Rectangle(WinRect.Left, WinRect.Top, WinRect.Right - WinRect.Left, WinRect.Bottom - WinRect.Top)
        End If

    End Function

    Private Shared Function GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer, ByVal FormRect As Rectangle) As Boolean
        'for a FLOATING form: checks that (xPos, yPos) is inside the working area of a screen
        'otherwise it is moved into the working area of the primary screen
        Dim FrmPnt As Point = New Point(xPos, yPos)

        ' A floating form has no parent offset, so the deltas are reset.
        TopDelta = 0
        LeftDelta = 0

        Dim oneFound As Boolean = False
        ' Only the top-left point is tested, so a form that hangs partly off a screen still counts
        ' as found.
        For Each Scr As Screen In Screen.AllScreens
            If Scr.WorkingArea.Contains(FrmPnt) Then
                oneFound = True
            End If
        Next Scr

        If Not oneFound Then
            MoveBackToWorkingArea(xPos, yPos, Screen.PrimaryScreen.WorkingArea, FormRect.Width, FormRect.Height)
            Return False
        End If

        Return True

    End Function


    'This uses screen units not Screen client or client parent units
    Private Shared Sub GetAppPosition(ByVal oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPosScreen As Integer, ByRef yPosScreen As Integer)

        Dim App_rect As Rectangle = GetWindowRectangle(oApp.hWnd)
        xPosScreen = App_rect.Left
        yPosScreen = App_rect.Top

    End Sub

    'FormRect gives the width and height of the Form;
    '(xInAppWindow, yInAppWindow) are relative to the application window
    Private Shared Function GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, _
                               ByVal FormRect As Rectangle, _
                               ByRef xInAppWindow As Integer, ByRef yInAppWindow As Integer) As Boolean


        Dim FormPoint As Point
        Dim FormOnScreen As Boolean = False

        'do nothing for Minimized parent
        If oApp.WindowState = 1 Then
            Return FormOnScreen
        End If

        'get Screen location of AppWindow
        Dim ApprRect As Rectangle = GetWindowRectangle(oApp.hWnd)

        Dim DifP As Integer
        Dim DifT As Integer
        Dim SeScreenRECT As Rectangle

        If oApp.WindowState = 0 Then
            'If the Window is in the Normal State
            FormOnScreen = True

            FormPoint = New Point(xInAppWindow + ApprRect.Left, yInAppWindow + ApprRect.Top)

            'keep the form inside the application window
            If Not ApprRect.Contains(FormPoint) Then
                MoveBackToWorkingArea(FormPoint.X, FormPoint.Y, ApprRect, FormRect.Width, FormRect.Height)
            End If

            'convert back to a position relative to the application window
            xInAppWindow = FormPoint.X - ApprRect.Left
            yInAppWindow = FormPoint.Y - ApprRect.Top

        ElseIf oApp.WindowState = 2 Then
            'maximized window
            FormOnScreen = True

            'find the screen that contains the center of the application window
            FormPoint = New Point(CInt(ApprRect.Left + ApprRect.Width / 2), _
                                  CInt(ApprRect.Y + ApprRect.Height / 2))

            ' Using the center picks the screen the window mostly covers, even if its corner lies
            ' outside every working area.
            SeScreenRECT = GetScreenRectangleFromPoint(FormPoint)

            DifP = ApprRect.Top - SeScreenRECT.Top
            DifT = ApprRect.Left - SeScreenRECT.Left
            FormPoint = New Point(xInAppWindow + ApprRect.Left, yInAppWindow + ApprRect.Top)

            'keep the form inside the working area of that screen
            If Not SeScreenRECT.Contains(FormPoint) Then
                MoveBackToWorkingArea(FormPoint.X, FormPoint.Y, SeScreenRECT, FormRect.Width, FormRect.Height)
            End If

            'convert back to a position relative to the application window
            xInAppWindow = FormPoint.X - ApprRect.Left
            yInAppWindow = FormPoint.Y - ApprRect.Top
        End If

        Return FormOnScreen
    End Function

    'Moves a position that lies outside the given working area back into it
    Private Shared Sub MoveBackToWorkingArea(ByRef xPos As Integer, ByRef yPos As Integer, _
        ByVal workingArea As Rectangle, ByVal formWidth As Integer, ByVal formHeight As Integer)
        ' Only a position past the right or bottom edge is pulled back by the form's size.
        ' Example: area Left 0, Width 1920, form width 300, xPos 2000 gives 1620. A point inside
        ' the area is not moved, even if the form overhangs.
        If xPos > workingArea.Left + workingArea.Width Then
            xPos = workingArea.Left + workingArea.Width - formWidth
        End If
        If xPos < workingArea.Left Then
            xPos = workingArea.Left
        End If

        If yPos > workingArea.Top + workingArea.Height Then
            yPos = workingArea.Top + workingArea.Height - formHeight
        End If
        ' Checked after the bottom rule, so a form taller than the area ends aligned to the top
        ' edge. Left works the same way.
        If yPos < workingArea.Top Then
            yPos = workingArea.Top
        End If

    End Sub

    'Returns the working area of the screen that contains the point,
    'or the working area of the primary screen
    Private Shared Function GetScreenRectangleFromPoint(ByVal pt As Point) As Rectangle

        For Each Scr As Screen In Screen.AllScreens
            If Scr.WorkingArea.Contains(pt) Then
                Return Scr.WorkingArea
            End If
        Next Scr

        ' Fallback when the point lies on no screen, e.g. in a gap between monitors.
        Return Screen.PrimaryScreen.WorkingArea
    End Function
End Class
