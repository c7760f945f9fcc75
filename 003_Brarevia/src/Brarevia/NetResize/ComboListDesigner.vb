' Provides design-time behavior for a ComboBox-based control. Initialize hooks the control's
' StyleChanged event so the selection glyphs are resynchronized whenever the style changes, and
' Dispose removes that same handler. A newly dropped component gets FormattingEnabled and an empty
' Text. Several properties are hidden from the property grid, and the selection rules let the
' control be moved and sized from every edge.
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace Brarevia.NetResize
    Friend Class ComboListDesigner
        Inherits ControlDesigner
        ''' <summary>
        ''' Keeps the exact delegate instance added in Initialize so that Dispose can remove it; it
        ''' stays Nothing if Initialize never ran, and then Dispose skips the removal.
        ''' </summary>
        Dim styleChangedHandler As EventHandler = Nothing

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If Not styleChangedHandler Is Nothing Then
                    ' Uses the same ComboBox cast as Initialize, so the handler is removed from
                    ' the object it was added to.
                    RemoveHandler CType(Control, ComboBox).StyleChanged, styleChangedHandler
                End If
            End If

            'call base.Dispose to do the default processing. 
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub Initialize(component As IComponent)

            'call base.Initialize to do the default processing. 
            MyBase.Initialize(component)

            ' allow resizing
            Me.AutoResizeHandles = True

            'hook on the StyleChanged event and listen when the style is changed. 
            styleChangedHandler = New EventHandler(AddressOf OnControlStyleChanged)
            AddHandler CType(Control, ComboBox).StyleChanged, styleChangedHandler
        End Sub

        ''' <summary>
        ''' Runs when a component is newly created on the design surface, so these defaults apply
        ''' only to fresh instances, not to controls loaded from existing designer code.
        ''' </summary>
        Public Overrides Sub InitializeNewComponent(defaultValues As IDictionary)
            MyBase.InitializeNewComponent(defaultValues)
            Dim cbo As ComboBox = CType(Me.Component, ComboBox)
            cbo.FormattingEnabled = True

            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.Component)("Text")
            ' Text is cleared only when its descriptor exists, is a writable and browsable String;
            ' writing through the descriptor lets the change pass through the designer's property
            ' notifications instead of setting the field directly.
            If prop IsNot Nothing AndAlso prop.PropertyType Is GetType(String) AndAlso Not prop.IsReadOnly AndAlso prop.IsBrowsable Then
                prop.SetValue(Me.Component, [String].Empty)
            End If
        End Sub

        ''' <summary>
        ''' The style of the control has been changed.
        ''' </summary>
        Private Sub OnControlStyleChanged(sender As [Object], e As EventArgs)
            If Not (Me.BehaviorService Is Nothing) Then
                Me.BehaviorService.SyncSelection()
            End If
        End Sub

        ''' <summary>
        ''' Removing these entries keeps the listed properties out of the Properties window for this
        ''' control; the base filtering runs first.
        ''' </summary>
        Protected Overrides Sub PreFilterProperties(properties As IDictionary)
            MyBase.PreFilterProperties(properties)
            properties.Remove("DrawMode")
            properties.Remove("DropDownStyle")
            properties.Remove("FlatStyle")
            properties.Remove("IntegralHeight")
            properties.Remove("MaxLength")
        End Sub

        Public Overrides ReadOnly Property SelectionRules() As SelectionRules
            Get
                ' Combining Moveable with all four sizeable edges lets the height be dragged in
                ' the designer as well as the width.
                Return SelectionRules.Visible Or SelectionRules.Moveable Or SelectionRules.TopSizeable Or SelectionRules.LeftSizeable Or SelectionRules.RightSizeable Or SelectionRules.BottomSizeable
            End Get
        End Property
    End Class
End Namespace
