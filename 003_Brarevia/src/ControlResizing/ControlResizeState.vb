' Captures a control's starting layout when a resize state is built: its position and size, its
' font sizes, and settings that apply only to list boxes, combo boxes, text boxes, grids, or one
' late-bound container whose Shapes are each recorded in a ControlBounds. Unless IsDesignerProcess
' returns True, the constructor also changes the control: it clears the anchor on undocked
' controls, gives each font a new instance, and may turn on label ellipsis. The stored values are
' then read and rewritten through Friend properties, with ResizeMode, FontResizeMode and IsDirty
' as flags. FindChildByShape maps a shape back to its record, and Dispose drops the references.
Namespace ControlResizing
    Friend Class ControlResizeState
        Implements IDisposable

#Region "Declarations"

        Private mbAcceptsReturn As Boolean
        Private mAnchor As System.Windows.Forms.AnchorStyles
        Private mControl As System.Windows.Forms.Control
        ''' <summary>
        ''' Zero when the control had no font at construction, in which case FontResizeMode is
        ''' reNone.
        ''' </summary>
        Private msFontSize As Single
        ''' <summary>
        ''' This and the next two sizes are set only for DataGridView controls and stay 0 for any
        ''' other control.
        ''' </summary>
        Private msColumnHeadersFontSize As Single
        Private msCellFontSize As Single
        Private msRowHeadersFontSize As Single
        Private mnHeight As Integer
        ''' <summary>
        ''' Read only from a CheckedListBox, ListBox or ComboBox; False for every other control.
        ''' </summary>
        Private mbIntegralHeight As Boolean
        Private mnLeft As Integer
        ''' <summary>
        ''' Multiline, AcceptsReturn, ScrollBars and WordWrap are read only from a TextBox and keep
        ''' their default values otherwise.
        ''' </summary>
        Private mbMultiline As Boolean
        Private mScrollBars As System.Windows.Forms.ScrollBars
        ''' <summary>
        ''' Nothing unless the control's TypeName matched in the constructor; in that case it holds
        ''' one entry per item in the control's Shapes collection, in index order.
        ''' </summary>
        Private mChildBounds As System.Collections.Generic.List(Of ResizeShapes.ControlBounds)
        Private mnTop As Integer
        Private mnWidth As Integer
        Private mbWordWrap As Boolean
        Private mResizeMode As Brarevia.NetResize.NetResize.ResizeEnum
        Private mFontResizeMode As Brarevia.NetResize.NetResize.ResizeEnum
        ''' <summary>
        ''' Cleared at the end of the constructor; nothing in this class sets it to True.
        ''' </summary>
        Private mbIsDirty As Boolean

#End Region

#Region "Constructors and Destructors"

        ''' <summary>
        ''' Reads oControl's current state into the fields; oResize is consulted only for
        ''' LabelsAutoEllipse. The type checks form one If/ElseIf chain, so each control gets at
        ''' most one of the list, text box, grid or shape branches. CheckedListBox is tested before
        ''' ListBox because it derives from ListBox.
        ''' </summary>
        Friend Sub New(ByVal oResize As Brarevia.NetResize.NetResize, ByVal oControl As System.Windows.Forms.Control)
            Dim bDesignTime As Boolean
            Dim nIndex As Integer
            bDesignTime = IsDesignerProcess()
            ' For example, a control docked Fill keeps its anchor, while an undocked control
            ' anchored Top, Left ends up with None.
            If Not bDesignTime AndAlso oControl.Dock = System.Windows.Forms.DockStyle.None AndAlso oControl.Anchor <> System.Windows.Forms.AnchorStyles.None Then
                oControl.Anchor = System.Windows.Forms.AnchorStyles.None
            End If
            Me.mControl = oControl
            Me.mnLeft = oControl.Left
            Me.mnTop = oControl.Top
            Me.mnWidth = oControl.Width
            Me.mnHeight = oControl.Height
            If TypeOf oControl Is System.Windows.Forms.CheckedListBox Then
                Me.mbIntegralHeight = CType(oControl, System.Windows.Forms.CheckedListBox).IntegralHeight
            ElseIf TypeOf oControl Is System.Windows.Forms.ListBox Then
                Me.mbIntegralHeight = CType(oControl, System.Windows.Forms.ListBox).IntegralHeight
            ElseIf TypeOf oControl Is System.Windows.Forms.ComboBox Then
                Me.mbIntegralHeight = CType(oControl, System.Windows.Forms.ComboBox).IntegralHeight
            Else
                Dim oBounds As ResizeShapes.ControlBounds
                If TypeOf oControl Is System.Windows.Forms.TextBox Then
                    With CType(oControl, System.Windows.Forms.TextBox)
                        Me.mbMultiline = .Multiline
                        Me.mbAcceptsReturn = .AcceptsReturn
                        Me.mScrollBars = .ScrollBars
                        Me.mbWordWrap = .WordWrap
                    End With
                ElseIf TypeOf oControl Is System.Windows.Forms.DataGridView Then
                    With CType(oControl, System.Windows.Forms.DataGridView)
                        ' The grid's font sizes are read before its fonts are replaced, so the
                        ' stored values are the starting sizes.
                        Me.msCellFontSize = .DefaultCellStyle.Font.Size
                        Me.msColumnHeadersFontSize = .ColumnHeadersDefaultCellStyle.Font.Size
                        Me.msRowHeadersFontSize = .RowHeadersDefaultCellStyle.Font.Size
                        If Not bDesignTime Then
                            ' New Font(font, style) gives each cell style its own Font instance,
                            ' with the same family, size and style.
                            .DefaultCellStyle.Font = New System.Drawing.Font(.DefaultCellStyle.Font, .DefaultCellStyle.Font.Style)
                            .ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font(.ColumnHeadersDefaultCellStyle.Font, .ColumnHeadersDefaultCellStyle.Font.Style)
                            .RowHeadersDefaultCellStyle.Font = New System.Drawing.Font(.RowHeadersDefaultCellStyle.Font, .RowHeadersDefaultCellStyle.Font.Style)
                        End If
                    End With
                ElseIf TypeName(oControl) = a.k("UwBoAGEAcABlAEMAbwBuAHQAYQBpAG4AZQByAA==") Then
                    mChildBounds = New System.Collections.Generic.List(Of ResizeShapes.ControlBounds)
                    With CObj(oControl)
                        ' If Shapes is empty, the loop body never runs and mChildBounds stays an
                        ' empty list rather than Nothing.
                        For nIndex = 0 To .Shapes.Count - 1
                            Dim oShape As Object
                            oShape = .Shapes(nIndex)
                            oBounds = New ResizeShapes.ControlBounds(oShape)
                            Me.mChildBounds.Add(oBounds)
                        Next nIndex
                    End With
                End If
            End If
            ' TabPage controls start as reNoResize; every other control starts as reResize.
            If TypeOf oControl Is System.Windows.Forms.TabPage Then
                Me.mResizeMode = Brarevia.NetResize.NetResize.ResizeEnum.reNoResize
            Else
                Me.mResizeMode = Brarevia.NetResize.NetResize.ResizeEnum.reResize
            End If
            If Not bDesignTime AndAlso TypeOf oControl Is System.Windows.Forms.Label Then
                With CType(oControl, System.Windows.Forms.Label)
                    ' This only turns ellipsis on; a label that already uses it, or a
                    ' LabelsAutoEllipse of False, leaves the label as it is.
                    If Not .AutoEllipsis AndAlso oResize.LabelsAutoEllipse Then
                        .AutoEllipsis = True
                    End If
                End With
            End If
            ' A control with no font gets FontSize 0 and reNone. Otherwise its size is stored
            ' first, and the font is then replaced by an equivalent new instance unless
            ' IsDesignerProcess returned True.
            If oControl.Font IsNot Nothing Then
                Me.mFontResizeMode = Brarevia.NetResize.NetResize.ResizeEnum.reResize
                Me.msFontSize = oControl.Font.Size
                If Not bDesignTime Then
                    oControl.Font = New System.Drawing.Font(oControl.Font, oControl.Font.Style)
                End If
            Else
                Me.msFontSize = 0
                Me.mFontResizeMode = Brarevia.NetResize.NetResize.ResizeEnum.reNone
            End If
            ' The state starts clean even though the control itself may have been changed above.
            Me.mbIsDirty = False
        End Sub

        ''' <summary>
        ''' Uppercases the current process name and returns True when it equals any of the three
        ''' values returned by a.k, and False otherwise. The first two values share one Case and the
        ''' third has its own; both Cases are empty and fall through to the Return True after End
        ''' Select.
        ''' </summary>
        Private Function IsDesignerProcess() As Boolean
            Dim sProcessName As String = System.Diagnostics.Process.GetCurrentProcess().ProcessName.ToUpper()
            Select Case sProcessName
                Case a.k("RABFAFYARQBOAFYA"), a.k("VgBCAEUAWABQAFIARQBTAFMA")
                Case a.k("VgBDAFMARQBYAFAAUgBFAFMAUwA=")
                Case Else
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Compares by reference with Is, not by value, and returns the first match after a linear
        ''' scan. It returns Nothing when no shapes were recorded or when no entry holds the given
        ''' object.
        ''' </summary>
        Friend Function FindChildByShape(ByVal oShape As Object) As ResizeShapes.ControlBounds
            Dim oFound As ResizeShapes.ControlBounds = Nothing
            If Me.mChildBounds IsNot Nothing Then
                For Each oBounds As ResizeShapes.ControlBounds In Me.mChildBounds
                    If oBounds.Shape Is oShape Then
                        oFound = oBounds
                        Exit For
                    End If
                Next oBounds
            End If
            Return oFound
        End Function

#End Region

#Region "Elements"

        ''' <summary>
        ''' Clears the control reference and each child's Shape before emptying the list, so this
        ''' object no longer keeps the control or its shapes reachable. Neither the control nor the
        ''' shapes are disposed. A second call finds both fields Nothing and only repeats
        ''' SuppressFinalize.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            If Me.mControl IsNot Nothing Then
                Me.mControl = Nothing
            End If
            If Me.mChildBounds IsNot Nothing Then
                For Each oBounds As ResizeShapes.ControlBounds In Me.mChildBounds
                    oBounds.Shape = Nothing
                Next oBounds
                Me.mChildBounds.Clear()
                Me.mChildBounds = Nothing
            End If
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Emulate PUBLIC attributes"

        Friend Property AcceptsReturn() As Boolean
            Get
                Return Me.mbAcceptsReturn
            End Get
            Set(ByVal Value As Boolean)
                Me.mbAcceptsReturn = Value
            End Set
        End Property

        Friend Property Control() As System.Windows.Forms.Control
            Get
                Return Me.mControl
            End Get
            Set(ByVal Value As System.Windows.Forms.Control)
                Me.mControl = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the size read at construction, or 0 when the control had no font; the setter can
        ''' replace it.
        ''' </summary>
        Friend Property FontSize() As Single
            Get
                Return Me.msFontSize
            End Get
            Set(ByVal Value As Single)
                Me.msFontSize = Value
            End Set
        End Property

        Friend Property ColumnHeadersFontSize() As Single
            Get
                Return Me.msColumnHeadersFontSize
            End Get
            Set(ByVal Value As Single)
                Me.msColumnHeadersFontSize = Value
            End Set
        End Property

        Friend Property CellFontSize() As Single
            Get
                Return Me.msCellFontSize
            End Get
            Set(ByVal Value As Single)
                Me.msCellFontSize = Value
            End Set
        End Property

        Friend Property RowHeadersFontSize() As Single
            Get
                Return Me.msRowHeadersFontSize
            End Get
            Set(ByVal Value As Single)
                Me.msRowHeadersFontSize = Value
            End Set
        End Property

        Friend Property Height() As Integer
            Get
                Return Me.mnHeight
            End Get
            Set(ByVal Value As Integer)
                Me.mnHeight = Value
            End Set
        End Property

        Friend Property IntegralHeight() As Boolean
            Get
                Return Me.mbIntegralHeight
            End Get
            Set(ByVal Value As Boolean)
                Me.mbIntegralHeight = Value
            End Set
        End Property

        Friend Property Left() As Integer
            Get
                Return Me.mnLeft
            End Get
            Set(ByVal Value As Integer)
                Me.mnLeft = Value
            End Set
        End Property

        Friend Property Multiline() As Boolean
            Get
                Return Me.mbMultiline
            End Get
            Set(ByVal Value As Boolean)
                Me.mbMultiline = Value
            End Set
        End Property

        Friend Property ScrollBars() As System.Windows.Forms.ScrollBars
            Get
                Return Me.mScrollBars
            End Get
            Set(ByVal Value As System.Windows.Forms.ScrollBars)
                Me.mScrollBars = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the field itself, not a copy, so callers can change the recorded entries. It is
        ''' Nothing for controls without recorded shapes and after Dispose.
        ''' </summary>
        Friend ReadOnly Property ChildBounds() As System.Collections.Generic.List(Of ResizeShapes.ControlBounds)
            Get
                Return Me.mChildBounds
            End Get
        End Property

        Friend Property Top() As Integer
            Get
                Return Me.mnTop
            End Get
            Set(ByVal Value As Integer)
                Me.mnTop = Value
            End Set
        End Property

        Friend Property Width() As Integer
            Get
                Return Me.mnWidth
            End Get
            Set(ByVal Value As Integer)
                Me.mnWidth = Value
            End Set
        End Property

        Friend Property WordWrap() As Boolean
            Get
                Return Me.mbWordWrap
            End Get
            Set(ByVal Value As Boolean)
                Me.mbWordWrap = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts as reNoResize for a TabPage and as reResize for any other control.
        ''' </summary>
        Friend Property ResizeMode() As Brarevia.NetResize.NetResize.ResizeEnum
            Get
                Return Me.mResizeMode
            End Get
            Set(ByVal Value As Brarevia.NetResize.NetResize.ResizeEnum)
                Me.mResizeMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts as reResize when the control had a font and as reNone when it had none.
        ''' </summary>
        Friend Property FontResizeMode() As Brarevia.NetResize.NetResize.ResizeEnum
            Get
                Return Me.mFontResizeMode
            End Get
            Set(ByVal Value As Brarevia.NetResize.NetResize.ResizeEnum)
                Me.mFontResizeMode = Value
            End Set
        End Property

        Friend Property IsDirty() As Boolean
            Get
                Return Me.mbIsDirty
            End Get
            Set(ByVal Value As Boolean)
                Me.mbIsDirty = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
