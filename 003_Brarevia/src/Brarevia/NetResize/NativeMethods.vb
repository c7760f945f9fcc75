' Collects Win32 constants, a RECT structure and user32 imports for the NetResize code, plus a few
' managed helpers built on them. The helpers pack message parameters and read the desktop DPI.
' They also force a full window repaint, find the MdiClient of an MDI form and round fractional
' values. One helper uses NetResize's excluded-type list to decide whether a control's children
' are processed. RECT has sequential layout so it can be passed by reference to SendMessage for
' messages that read or fill a rectangle.
Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Windows.Forms

Namespace Brarevia.NetResize

    ' The class suppresses the "found members to expose via managed methods" FxCop warning
    ' in a manner that allows it to be globally suppressed.
    <SuppressUnmanagedCodeSecurity()> _
    Friend Class NativeMethods

#Region "Costanti API NativeMethods"
        ''' <summary>
        ''' Index for GetWindowLong and SetWindowLong that selects the extended window style.
        ''' </summary>
        Public Const GWL_EXSTYLE As Integer = (-20)
        Public Const EM_GETRECT As Integer = &HB2
        Public Const EM_SETRECT As Integer = &HB3
        Public Const EM_SETRECTNP As Integer = &HB4

        ''' <summary>
        ''' Margin flags for EM_SETMARGINS; EC_USEFONTINFO also serves as the 16-bit mask in
        ''' MakeLParam.
        ''' </summary>
        Public Const EC_LEFTMARGIN As Integer = &H1
        Public Const EC_RIGHTMARGIN As Integer = &H2
        Public Const EC_USEFONTINFO As Integer = &HFFFF

        Public Const EM_SETMARGINS As Integer = &HD3
        Public Const EM_GETMARGINS As Integer = &HD4

        Public Const RDW_ERASE As Integer = &H4
        Public Const RDW_FRAME As Integer = &H400
        Public Const RDW_INVALIDATE As Integer = &H1
        Public Const RDW_ALLCHILDREN As Integer = &H80
        Public Const RDW_UPDATENOW As Integer = &H100
        ''' <summary>
        ''' The combined value is 1413 (&amp;H585): invalidate and erase the window with its frame
        ''' and all children, then repaint at once.
        ''' </summary>
        Public Const RDW_REDRAWWINDOW As Integer = RDW_ERASE Or RDW_FRAME Or RDW_INVALIDATE Or RDW_ALLCHILDREN Or RDW_UPDATENOW

        ''' <summary>
        ''' Extended style that makes the system double-buffer painting of a window and its
        ''' descendants.
        ''' </summary>
        Public Const WS_EX_COMPOSITED As Int32 = 33554432 '&H2000000
        ''' <summary>
        ''' A wParam of 0 suspends redrawing of a window and 1 resumes it.
        ''' </summary>
        Public Const WM_SETREDRAW As Int32 = 11 '&HB

        Public Const SW_RESTORE As Integer = 9

        ''' <summary>
        ''' Field order matches the Win32 RECT: left, top, right and bottom as four 32-bit integers.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
            Public Sub New(ByVal RC As Rectangle)
                Left = RC.Left
                Top = RC.Top
                Right = RC.Right
                Bottom = RC.Bottom
            End Sub
            Public Sub New(ByVal RC As RECT)
                Left = RC.Left
                Top = RC.Top
                Right = RC.Right
                Bottom = RC.Bottom
            End Sub
            Public Function IsEqual(ByVal RC As RECT) As Boolean
                Return (Left = RC.Left AndAlso Top = RC.Top AndAlso Right = RC.Right AndAlso Bottom = RC.Bottom)
            End Function
            Public Overrides Function ToString() As String
                ' Reports position and size rather than right and bottom: Left 10, Top 20, Right
                ' 110, Bottom 70 gives "10 20 100 50".
                Return (Left.ToString + " " + Top.ToString + " " + (Right - Left).ToString + " " + (Bottom - Top).ToString)
            End Function
            ''' <summary>
            ''' Width and Height are negative when the edges are reversed, since nothing normalises
            ''' them.
            ''' </summary>
            Public Function Width() As Integer
                Return (Right - Left)
            End Function
            Public Function Height() As Integer
                Return (Bottom - Top)
            End Function
        End Structure

#End Region

#Region "API NativeMethods"

        Public Shared Function MakeLParam(ByVal LoWord As Integer, ByVal HiWord As Integer) As Integer
            ' The low word is masked to 16 bits and the high word is shifted into the top half:
            ' MakeLParam(5, 10) = (10 << 16) Or 5 = 655365. Any bits of HiWord above 16 are lost,
            ' and a high word of &H8000 or more gives a negative Integer.
            Return ((HiWord << 16) Or (LoWord And EC_USEFONTINFO))
        End Function

        Public Shared Function GetSystemDPI() As Integer
            Using g As Graphics = Graphics.FromHwnd(GetDesktopWindow())
                ' The smaller of the horizontal and vertical DPI is converted to Integer on
                ' return; 0 is returned only when no Graphics is obtained.
                If Not g Is Nothing Then Return Math.Min(g.DpiX, g.DpiY)
            End Using
            Return 0
        End Function

        <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function GetWindowLongW(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As IntPtr
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        End Function

        ''' <summary>
        ''' Same user32 entry point as SendMessage, but lParam is marshalled as a pointer to a RECT
        ''' so the window can read or fill it, as EM_GETRECT and EM_SETRECT need.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function SendMessageRect(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByRef lParam As RECT) As IntPtr
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function ShowWindow(ByVal hwnd As IntPtr, ByVal nCmdShow As Int32) As Boolean
        End Function

        <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function GetDesktopWindow() As IntPtr
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function GetForegroundWindow() As IntPtr
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function IsChild(ByVal hWndParent As IntPtr, ByVal hWnd As IntPtr) As Boolean
        End Function

        <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function ReleaseCapture() As Boolean
        End Function

        Public Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function GetFocus() As IntPtr
        End Function

        <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function RedrawWindow(ByVal hwnd As IntPtr, ByVal lprcUpdate As IntPtr, ByVal hrgnUpdate As IntPtr, ByVal fuRedraw As Integer) As Boolean
        End Function

        Public Declare Auto Function SetProp Lib "user32" (ByVal hWnd As IntPtr, ByVal lpString As String, ByVal hData As IntPtr) As Boolean

        Public Declare Auto Function RemoveProp Lib "user32" (ByVal hWnd As IntPtr, ByVal lpString As String) As IntPtr

        <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function SetWindowLongW(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As IntPtr
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function ClientToScreen(ByVal hWnd As IntPtr, ByRef pt As Point) As Int32
        End Function

        Public Shared Function CanRecurseControlChilds(ByVal oResize As NetResize, ByVal oControl As Control) As Boolean
            If Not oControl Is Nothing Then
                ' The exact type's full name is checked first. If it is not in the excluded list,
                ' the immediate base type's name is used instead, so a direct subclass of an
                ' excluded control gets that control's setting. A Nothing control returns False.
                Dim oType As Type = oControl.GetType
                Dim sFullName As String = oType.FullName
                If Not oResize.ExcludedTypeFind(sFullName) Is Nothing Then
                    Return oResize.ExcludedTypeResizeChildren(sFullName)
                Else
                    sFullName = oType.BaseType.FullName
                    Return oResize.ExcludedTypeResizeChildren(sFullName)
                End If
            Else
                Return False
            End If
        End Function

        Public Shared Sub WindowRedraw(ByVal hWindow As IntPtr)
            ' With no rectangle and no region, the redraw covers the whole window.
            RedrawWindow(hWindow, IntPtr.Zero, IntPtr.Zero, RDW_REDRAWWINDOW)
        End Sub

        Public Shared Function MDIClient(ByVal oForm As Form) As MdiClient
            If Not oForm Is Nothing Then
                Dim oMDIParent As Form = Nothing
                ' An MDI child resolves to its parent and a container resolves to itself; any
                ' other form returns Nothing.
                If oForm.IsMdiChild Then
                    oMDIParent = oForm.MdiParent
                ElseIf oForm.IsMdiContainer Then
                    oMDIParent = oForm
                End If
                If Not oMDIParent Is Nothing Then
                    ' Returns the first MdiClient found in the parent's own Controls collection.
                    For Each C As Control In oMDIParent.Controls
                        If TypeOf C Is MdiClient Then
                            Return DirectCast(C, MdiClient)
                        End If
                    Next
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Arrotonda per eccesso un numero con virgola
        ''' al numero intero successivo (es. 6,1 --> 7; 6,9 --> 7)
        ''' </summary>
        Public Shared Function RoundIntUp(ByVal value As Double) As Integer
            ' Truncate cuts toward zero and any leftover fraction adds 1: 6.1 gives 6 then 7, 7.0
            ' stays 7, and -6.1 gives -6 then -5. CInt raises OverflowException outside the
            ' Integer range.
            Dim dRounded As Double = Math.Truncate(value)
            If (value - dRounded) <> 0 Then dRounded += 1
            Return CInt(dRounded)
        End Function

#End Region

    End Class
End Namespace
