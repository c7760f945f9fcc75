Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Brarevia.NetResize

    ''' <summary>
    ''' Per-type resize switches. The parameterless constructor leaves all four switches True.
    ''' </summary>
    Friend Class ExcludedTypeSettings
        ''' <summary>
        ''' These fields are public, and NetResize's ExcludedTypeResize functions read them
        ''' directly. A type with no entry at all is resized as if every switch here were True.
        ''' </summary>
        Public ResizeLocation As Boolean = True
        Public ResizeSize As Boolean = True
        Public ResizeChildren As Boolean = True
        Public ResizeFont As Boolean = True
        Public Sub New()
        End Sub
        ''' <summary>
        ''' ExcludedTypeAdd builds entries through this constructor. It stores them by full name, so
        ''' a second call for the same type replaces the first entry.
        ''' </summary>
        Public Sub New(ByVal bResizeLocation As Boolean, ByVal bResizeSize As Boolean, _
            ByVal bResizeChildren As Boolean, ByVal bResizeFont As Boolean)
            ResizeLocation = bResizeLocation
            ResizeSize = bResizeSize
            ResizeChildren = bResizeChildren
            ResizeFont = bResizeFont
        End Sub
    End Class
End Namespace
