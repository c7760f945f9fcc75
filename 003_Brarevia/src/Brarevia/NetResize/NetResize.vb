Namespace Brarevia.NetResize
    ''' <summary>
    ''' Scales the bounds and fonts of the controls on ParentForm as the form is resized. Every
    ''' control gets a ControlObject record with its originals; this component hooks the form,
    ''' keeps the records and runs the resize passes.
    ''' </summary>
    Public Class NetResize
        Inherits Component

        Friend Enum ResizeEnum
            reNone
            reResize
            reNoResize
        End Enum

        Private WithEvents m_ParentForm As Form = Nothing
        ''' <summary>
        ''' One record per control, keyed by the control.
        ''' </summary>
        Private m_Controls As New Dictionary(Of Control, ControlObject)
        ''' <summary>
        ''' Keyed by the type's full name, matched without regard to case.
        ''' </summary>
        Private m_ExcludedTypes As New Dictionary(Of String, ExcludedTypeSettings)(StringComparer.OrdinalIgnoreCase)
        Private m_IsDisposed As Boolean = False
        Private m_InitializedForm As Boolean = False
        Private m_LabelsAutoEllipse As Boolean = False
        Private m_FontScalePercent As Integer = 100
        Private m_CurrentRatioFont As Single = 1
        Private m_DataGridViewPresent As Boolean = False
        Private m_ActiveControl As Control = Nothing

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            MyBase.New()
            container.Add(Me)
        End Sub

#Region "Properties"
        ''' <summary>
        ''' The form to resize. Setting it drops the records of the previous form and records the
        ''' new form and, through ControlAdded, every control on it.
        ''' </summary>
        <DefaultValue(GetType(Form), Nothing)> _
        Public Property ParentForm() As Form
            Get
                Return m_ParentForm
            End Get
            Set(ByVal value As Form)
                If Not value Is m_ParentForm Then
                    ClearControls()
                    m_ParentForm = value
                    m_InitializedForm = False
                    If Not value Is Nothing Then
                        ControlAdded(value)
                        DataGridViewPresentRefresh()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' When set, labels recorded from then on get AutoEllipsis.
        ''' </summary>
        <DefaultValue(False)> _
        Public Property LabelsAutoEllipse() As Boolean
            Get
                Return m_LabelsAutoEllipse
            End Get
            Set(ByVal value As Boolean)
                m_LabelsAutoEllipse = value
            End Set
        End Property

        ''' <summary>
        ''' How much of the form's size ratio the fonts follow: 100 follows it in full, 0 keeps the
        ''' original sizes. A change is applied to the form at once.
        ''' </summary>
        <DefaultValue(100)> _
        Public Property FontScalePercent() As Integer
            Get
                Return m_FontScalePercent
            End Get
            Set(ByVal value As Integer)
                If Not value = m_FontScalePercent Then
                    m_FontScalePercent = value
                    ResizeForm()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The form's ratio for fonts at the last pass: the smaller of its width and height ratios
        ''' against the original client size, 1 before the first pass.
        ''' </summary>
        Friend ReadOnly Property CurrentRatioFont() As Single
            Get
                Return m_CurrentRatioFont
            End Get
        End Property

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property

        Friend ReadOnly Property IsDisposed() As Boolean
            Get
                Return m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' False until the form has been shown. Until then the records keep taking the form's
        ''' layout as their originals.
        ''' </summary>
        Friend ReadOnly Property InitializedForm() As Boolean
            Get
                Return m_InitializedForm
            End Get
        End Property
#End Region

#Region "Public methods"
        ''' <summary>
        ''' Controls of this type (full name) get the given switches instead of full resizing. It
        ''' applies to controls recorded after the call, so it is called before ParentForm is set.
        ''' </summary>
        Public Sub ExcludedTypeAdd(ByVal sFullName As String, ByVal bResizeLocation As Boolean, ByVal bResizeSize As Boolean, _
            ByVal bResizeChildren As Boolean, ByVal bResizeFont As Boolean)
            m_ExcludedTypes(sFullName) = New ExcludedTypeSettings(bResizeLocation, bResizeSize, bResizeChildren, bResizeFont)
        End Sub

        Public Sub ShowFontScaleDialog()
            Using dlg As New FontScaleDialog
                dlg.NetResize = Me
                dlg.ShowDialog(m_ParentForm)
            End Using
        End Sub

        Public Sub ShowAbout()
            Using dlg As New frmAbout
                dlg.ShowDialog(m_ParentForm)
            End Using
        End Sub
#End Region

#Region "Excluded types"
        ''' <summary>
        ''' Nothing when the type is not listed.
        ''' </summary>
        Friend Function ExcludedTypeFind(ByVal sFullName As String) As ExcludedTypeSettings
            Dim oSettings As ExcludedTypeSettings = Nothing
            m_ExcludedTypes.TryGetValue(sFullName, oSettings)
            Return oSettings
        End Function

        ' A type that is not listed is fully resized.
        Friend Function ExcludedTypeResizeLocation(ByVal sFullName As String) As Boolean
            Dim oSettings As ExcludedTypeSettings = ExcludedTypeFind(sFullName)
            Return oSettings Is Nothing OrElse oSettings.ResizeLocation
        End Function

        Friend Function ExcludedTypeResizeSize(ByVal sFullName As String) As Boolean
            Dim oSettings As ExcludedTypeSettings = ExcludedTypeFind(sFullName)
            Return oSettings Is Nothing OrElse oSettings.ResizeSize
        End Function

        Friend Function ExcludedTypeResizeChildren(ByVal sFullName As String) As Boolean
            Dim oSettings As ExcludedTypeSettings = ExcludedTypeFind(sFullName)
            Return oSettings Is Nothing OrElse oSettings.ResizeChildren
        End Function

        Friend Function ExcludedTypeResizeFont(ByVal sFullName As String) As Boolean
            Dim oSettings As ExcludedTypeSettings = ExcludedTypeFind(sFullName)
            Return oSettings Is Nothing OrElse oSettings.ResizeFont
        End Function
#End Region

#Region "Records"
        ''' <summary>
        ''' Records a control once, then its children when recursion into it is allowed. A control
        ''' added after the form is initialized was placed at the present scale: its originals are
        ''' taken back to the unscaled layout, and it is scaled at once like the others.
        ''' </summary>
        Friend Sub ControlAdded(ByVal oControl As Control)
            Dim o As ControlObject = AddControl(oControl)
            If Not o Is Nothing AndAlso m_InitializedForm AndAlso Not Me.IsDesignMode Then
                Dim oParent As ControlObject = ControlFind(oControl.Parent)
                If Not oParent Is Nothing Then
                    Dim rx As Double = GetRatio(oParent.CurrentClientRC.Width, oParent.OriginalClientRC.Width)
                    Dim ry As Double = GetRatio(oParent.CurrentClientRC.Height, oParent.OriginalClientRC.Height)
                    If o.ResizeLocation Then
                        o.OriginalLeft = CInt(o.OriginalLeft / rx)
                        o.OriginalTop = CInt(o.OriginalTop / ry)
                    End If
                    If o.ResizeSize Then
                        o.OriginalWidth = CInt(o.OriginalWidth / rx)
                        o.OriginalHeight = CInt(o.OriginalHeight / ry)
                    End If
                    ResizeControl(o, rx, ry)
                    ResizeChilds(o)
                End If
            End If
        End Sub

        Private Function AddControl(ByVal oControl As Control) As ControlObject
            If oControl Is Nothing OrElse m_Controls.ContainsKey(oControl) Then Return Nothing
            Dim o As New ControlObject(Me, oControl)
            m_Controls.Add(oControl, o)
            If NativeMethods.CanRecurseControlChilds(Me, oControl) AndAlso o.ResizeChildren Then
                For Each c As Control In oControl.Controls
                    AddControl(c)
                Next
            End If
            Return o
        End Function

        ''' <summary>
        ''' Drops and clears the records of the control and of its children.
        ''' </summary>
        Friend Sub ControlRemoved(ByVal oControl As Control)
            Dim o As ControlObject = ControlFind(oControl)
            If Not o Is Nothing Then
                m_Controls.Remove(oControl)
                o.Clear()
            End If
            If oControl Is m_ActiveControl Then m_ActiveControl = Nothing
            For Each c As Control In oControl.Controls
                ControlRemoved(c)
            Next
            DataGridViewPresentRefresh()
        End Sub

        Private Function ControlFind(ByVal oControl As Control) As ControlObject
            Dim o As ControlObject = Nothing
            If Not oControl Is Nothing Then m_Controls.TryGetValue(oControl, o)
            Return o
        End Function

        Private Sub ClearControls()
            For Each o As ControlObject In m_Controls.Values
                o.Clear()
            Next
            m_Controls.Clear()
            m_ActiveControl = Nothing
        End Sub

        ''' <summary>
        ''' Notes whether any recorded control is a DataGridView, whose cell styles the font pass
        ''' scales too.
        ''' </summary>
        Friend Sub DataGridViewPresentRefresh()
            m_DataGridViewPresent = False
            For Each oControl As Control In m_Controls.Keys
                If TypeOf oControl Is DataGridView Then
                    m_DataGridViewPresent = True
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' The form's newly focused control. A resize pass that leaves the form with no focused
        ''' control gives the focus back to it.
        ''' </summary>
        Friend Sub OnControlChangeFocus(ByVal oControl As Control)
            m_ActiveControl = oControl
        End Sub
#End Region

#Region "Layout helpers"
        ''' <summary>
        ''' A tab page fills its tab control's display area, selected or not.
        ''' </summary>
        Friend Sub SetTabPageSize(ByVal oPage As TabPage)
            SetTabPage2Size(oPage)
        End Sub

        ''' <summary>
        ''' The same for another tab page type, whose parent lays it out on its display area. The
        ''' bounds are set only when they differ, as setting them records the page again.
        ''' </summary>
        Friend Sub SetTabPage2Size(ByVal oPage As Control)
            If Not oPage.Parent Is Nothing AndAlso Not oPage.Bounds = oPage.Parent.DisplayRectangle Then
                oPage.Bounds = oPage.Parent.DisplayRectangle
            End If
        End Sub

        ''' <summary>
        ''' The client rectangle that the control's children are placed in: with bCurrent the
        ''' control's present one, otherwise rc, a stored one.
        ''' </summary>
        Friend Function CalcClientRectangle(ByVal oControl As Control, ByVal rc As Rectangle, ByVal bCurrent As Boolean) As Rectangle
            If bCurrent Then rc = oControl.ClientRectangle
            Return rc
        End Function

        ''' <summary>
        ''' At 100 percent the size follows the ratio in full; a lower percent takes only that part
        ''' of the change. For example 10 at ratio 1.5 gives 15 at 100 percent and 12.5 at 50. The
        ''' size never drops below 1, as a Font needs a positive size.
        ''' </summary>
        Friend Function GetNewFontSize(ByVal fSize As Single, ByVal fRatio As Single) As Single
            Return Math.Max(1.0F, fSize * (1 + (fRatio - 1) * m_FontScalePercent / 100.0F))
        End Function

        ''' <summary>
        ''' The font at the new size, or Nothing when there is no font or its size is already that.
        ''' </summary>
        Friend Function GetNewFont(ByVal oFont As Font, ByVal fSize As Single) As Font
            If oFont Is Nothing OrElse oFont.Size = fSize Then Return Nothing
            Return New Font(oFont.FontFamily, fSize, oFont.Style, oFont.Unit, oFont.GdiCharSet, oFont.GdiVerticalFont)
        End Function

        Private Shared Function GetRatio(ByVal iCurrent As Integer, ByVal iOriginal As Integer) As Double
            If iOriginal <= 0 Then Return 1
            Return iCurrent / iOriginal
        End Function
#End Region

#Region "Resize"
        Private Sub m_ParentForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles m_ParentForm.Shown
            m_InitializedForm = True
        End Sub

        Private Sub m_ParentForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles m_ParentForm.Resize
            ResizeForm()
        End Sub

        ''' <summary>
        ''' Scales every record from its originals to the form's present client size, parents
        ''' before their children.
        ''' </summary>
        Private Sub ResizeForm()
            If m_ParentForm Is Nothing OrElse m_IsDisposed OrElse Not m_InitializedForm OrElse Me.IsDesignMode Then Exit Sub
            If m_ParentForm.WindowState = FormWindowState.Minimized Then Exit Sub
            Dim oForm As ControlObject = ControlFind(m_ParentForm)
            If oForm Is Nothing Then Exit Sub
            oForm.CurrentClientRC = CalcClientRectangle(m_ParentForm, m_ParentForm.ClientRectangle, True)
            m_CurrentRatioFont = CSng(Math.Min(GetRatio(oForm.CurrentClientRC.Width, oForm.OriginalClientRC.Width), _
                GetRatio(oForm.CurrentClientRC.Height, oForm.OriginalClientRC.Height)))
            ResizeChilds(oForm)
            If m_ParentForm.ActiveControl Is Nothing AndAlso Not m_ActiveControl Is Nothing AndAlso m_ActiveControl.CanFocus Then
                m_ActiveControl.Focus()
            End If
        End Sub

        Private Sub ResizeChilds(ByVal oParent As ControlObject)
            Dim rx As Double = GetRatio(oParent.CurrentClientRC.Width, oParent.OriginalClientRC.Width)
            Dim ry As Double = GetRatio(oParent.CurrentClientRC.Height, oParent.OriginalClientRC.Height)
            For Each c As Control In oParent.OriginalControl.Controls
                Dim o As ControlObject = ControlFind(c)
                If Not o Is Nothing Then
                    ResizeControl(o, rx, ry)
                    ResizeChilds(o)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The font goes first, so the bounds set after it are kept. Tab pages take their size
        ''' from their tab control and splitter panels are left to their SplitContainer.
        ''' </summary>
        Private Sub ResizeControl(ByVal o As ControlObject, ByVal rx As Double, ByVal ry As Double)
            Dim c As Control = o.OriginalControl
            o.SaveProperties()
            If o.ResizeFont Then ResizeFont(o)
            If TypeOf c Is TabPage Then
                SetTabPageSize(CType(c, TabPage))
            ElseIf TypeName(c) = "NetTabPage2" Then
                SetTabPage2Size(c)
            ElseIf Not o.IsSplitterPanel Then
                Dim rc As New Rectangle(o.OriginalLeft, o.OriginalTop, o.OriginalWidth, o.OriginalHeight)
                If o.ResizeLocation Then rc.Location = New Point(CInt(rc.X * rx), CInt(rc.Y * ry))
                If o.ResizeSize Then rc.Size = New Size(CInt(rc.Width * rx), CInt(rc.Height * ry))
                If Not c.Bounds = rc Then c.Bounds = rc
            End If
            If o.ResizeSize AndAlso TypeOf c Is TabControl Then
                With CType(c, TabControl)
                    If Not o.OriginalItemSize.IsEmpty Then
                        .ItemSize = New Size(CInt(o.OriginalItemSize.Width * rx), CInt(o.OriginalItemSize.Height * ry))
                    End If
                    .Padding = New Point(CInt(o.OriginalPadding.X * rx), CInt(o.OriginalPadding.Y * ry))
                End With
            End If
            o.CurrentClientRC = CalcClientRectangle(c, c.ClientRectangle, True)
            If Not c.Size = o.PreviousSize Then
                o.PreviousSize = c.Size
                o.TextBoxAdjust()
            End If
            o.RestoreProperties()
        End Sub

        Private Sub ResizeFont(ByVal o As ControlObject)
            Dim c As Control = o.OriginalControl
            Dim oFont As Font
            If o.OriginalFontSize > 0 Then
                oFont = GetNewFont(c.Font, GetNewFontSize(o.OriginalFontSize, m_CurrentRatioFont))
                If Not oFont Is Nothing Then c.Font = oFont
            End If
            If m_DataGridViewPresent AndAlso TypeOf c Is DataGridView Then
                With CType(c, DataGridView)
                    oFont = GetNewFont(.DefaultCellStyle.Font, GetNewFontSize(o.OriginalFontSizeDefaultCellStyle, m_CurrentRatioFont))
                    If Not oFont Is Nothing Then .DefaultCellStyle.Font = oFont
                    oFont = GetNewFont(.ColumnHeadersDefaultCellStyle.Font, GetNewFontSize(o.OriginalFontSizeColumnHeadersDefaultCellStyle, m_CurrentRatioFont))
                    If Not oFont Is Nothing Then .ColumnHeadersDefaultCellStyle.Font = oFont
                    oFont = GetNewFont(.RowHeadersDefaultCellStyle.Font, GetNewFontSize(o.OriginalFontSizeRowHeadersDefaultCellStyle, m_CurrentRatioFont))
                    If Not oFont Is Nothing Then .RowHeadersDefaultCellStyle.Font = oFont
                End With
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Clears every record and unhooks the form.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not m_IsDisposed Then
                m_IsDisposed = True
                ClearControls()
                m_ParentForm = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
