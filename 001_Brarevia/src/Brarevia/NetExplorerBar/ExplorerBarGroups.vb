' Keeps the ordered list of ExplorerBarGroup objects that belong to one ExplorerBar, built on
' CollectionBase with its InnerList as the store. The add and insert methods put a group into the
' list and then hand it the owning bar through SetParentBar. Removing a group disposes it, so the
' collection ends each group's life. Groups are found by reference, index or key, and neighbour
' lookups walk the list to find a group's position. Clear empties the list from the end through
' Remove, and Dispose drops the bar reference before clearing.
Option Explicit On
Option Strict On

#Region " Imports "

Imports System

Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

#End Region

#Region "Explorer Bar Group Collection Class"

Namespace Brarevia.NetExplorerBar

    <Serializable()> _
    Public Class ExplorerBarGroups
        Inherits CollectionBase
        Implements IDisposable
        ''' <summary>
        ''' Marked NonSerialized, so a deserialized collection has no bar reference, and groups
        ''' added to it get Nothing as their parent bar.
        ''' </summary>
        <NonSerialized()> Private m_oNetExplorerBar As ExplorerBar = Nothing
        ''' <summary>
        ''' Leaves the bar unset, so groups added later are given Nothing through SetParentBar.
        ''' </summary>
        Friend Sub New()
            Me.m_oNetExplorerBar = Nothing
        End Sub
        Public Sub New(ByVal oNetExporerBar As ExplorerBar)
            Me.m_oNetExplorerBar = oNetExporerBar
        End Sub
        Public Function Contains(ByVal oGroup As ExplorerBarGroup) As Boolean
            Return (Me.InnerList.Contains(oGroup))
        End Function
        Public Function ExplorerBar() As ExplorerBar
            Return Me.m_oNetExplorerBar
        End Function
        ''' <summary>
        ''' Returns the first group whose Items holds the item, or Nothing when no group holds it.
        ''' </summary>
        Friend Function FindGroupByItem(ByVal oItem As ExplorerBarItem) As ExplorerBarGroup
            Dim oFoundGroup As ExplorerBarGroup = Nothing
            For Each oCurrentGroup As ExplorerBarGroup In Me.InnerList
                If oCurrentGroup.Items.Contains(oItem) Then
                    oFoundGroup = oCurrentGroup
                    Exit For
                End If
            Next
            Return oFoundGroup
        End Function
        ''' <summary>
        ''' With groups A, B, C, the next group of A is B. The last group, or a group not in the
        ''' list, gives Nothing.
        ''' </summary>
        Friend Function GetNextGroup(ByVal oGroup As ExplorerBarGroup) As ExplorerBarGroup
            Dim nGroupIndex As Integer
            Dim oCurrentGroup As ExplorerBarGroup
            Dim oNextGroup As ExplorerBarGroup = Nothing
            For nGroupIndex = 0 To Me.InnerList.Count - 1
                oCurrentGroup = CType(Me.InnerList(nGroupIndex), ExplorerBarGroup)
                If Not oCurrentGroup Is oGroup Then
                    Continue For
                Else
                    If nGroupIndex < Me.InnerList.Count - 1 Then
                        oNextGroup = CType(Me.InnerList(nGroupIndex + 1), ExplorerBarGroup)
                    End If
                    Exit For
                End If
            Next
            Return oNextGroup
        End Function
        ''' <summary>
        ''' The mirror of GetNextGroup: with A, B, C, the previous group of C is B. The first group,
        ''' or a group not in the list, gives Nothing.
        ''' </summary>
        Friend Function GetPreviousGroup(ByVal oGroup As ExplorerBarGroup) As ExplorerBarGroup
            Dim nGroupIndex As Integer
            Dim oCurrentGroup As ExplorerBarGroup
            Dim oPreviousGroup As ExplorerBarGroup = Nothing
            For nGroupIndex = 0 To Me.InnerList.Count - 1
                oCurrentGroup = CType(Me.InnerList(nGroupIndex), ExplorerBarGroup)
                If Not oCurrentGroup Is oGroup Then
                    Continue For
                Else
                    If nGroupIndex > 0 Then
                        oPreviousGroup = CType(Me.InnerList(nGroupIndex - 1), ExplorerBarGroup)
                    End If
                    Exit For
                End If
            Next
            Return oPreviousGroup
        End Function
        Public Function IndexOf(ByVal oGroup As ExplorerBarGroup) As Integer
            Return Me.InnerList.IndexOf(oGroup)
        End Function
        ''' <summary>
        ''' The keys are compared after ToUpper, so "tasks" finds a group keyed "Tasks". This
        ''' differs from the key indexer below, which uses a case-sensitive Equals. Returns -1 when
        ''' nothing matches.
        ''' </summary>
        Public Function IndexOf(ByVal sKey As String) As Integer
            Dim nIndex As Integer
            For nIndex = 0 To Me.InnerList.Count - 1
                If Me(nIndex).Key.ToUpper = sKey.ToUpper Then
                    Return nIndex
                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Each Add overload appends through InnerList and then sets the parent bar, because
        ''' InnerList calls do not raise the OnInsert hooks below.
        ''' </summary>
        Public Sub Add()
            Dim oGroup As New ExplorerBarGroup
            Dim oResult As Integer = Me.InnerList.Add(oGroup)
            oGroup.SetParentBar(Me.m_oNetExplorerBar)
        End Sub
        Public Sub Add(ByVal sText As String)
            Dim oGroup As New ExplorerBarGroup(sText)
            Dim oResult As Integer = Me.InnerList.Add(oGroup)
            oGroup.SetParentBar(Me.m_oNetExplorerBar)
        End Sub
        Public Sub Add(ByVal sText As String, ByVal sKey As String)
            Dim oGroup As New ExplorerBarGroup(sText, sKey)
            Dim oResult As Integer = Me.InnerList.Add(oGroup)
            oGroup.SetParentBar(Me.m_oNetExplorerBar)
        End Sub
        Public Sub Add(ByVal sText As String, ByVal sKey As String, ByVal oTitleImage As Image)
            Dim oGroup As New ExplorerBarGroup(sText, sKey, oTitleImage)
            Dim oResult As Integer = Me.InnerList.Add(oGroup)
            oGroup.SetParentBar(Me.m_oNetExplorerBar)
        End Sub
        Public Sub Add(ByVal oGroup As ExplorerBarGroup)
            Dim oResult As Integer = Me.InnerList.Add(oGroup)
            oGroup.SetParentBar(Me.m_oNetExplorerBar)
        End Sub
        Public Sub AddRange(ByVal oGroups As ExplorerBarGroup())
            For Each oGroup As ExplorerBarGroup In oGroups
                Dim oResult As Integer = Me.InnerList.Add(oGroup)
                oGroup.SetParentBar(Me.m_oNetExplorerBar)
            Next
        End Sub
        ''' <summary>
        ''' Removes from the end so each group goes through Remove and is disposed. Shadowing the
        ''' base Clear means OnClearComplete does not run on this path.
        ''' </summary>
        Public Shadows Sub Clear()
            Do While Me.Count <> 0
                Me.Remove(Me(Me.Count - 1))
            Loop
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.PerformDispose()
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' With A, B, C, InsertAfter(A, X) finds index 0 and inserts at 1, giving A, X, B, C. When
        ''' the anchor is last, it appends through Add. Throws ArgumentException if the anchor is
        ''' not in the list.
        ''' </summary>
        Public Sub InsertAfter(ByVal oGroup As ExplorerBarGroup, ByVal oNewGroup As ExplorerBarGroup)
            Dim nGroupIndex As Integer = Me.InnerList.IndexOf(oGroup)
            If nGroupIndex > -1 Then
                If nGroupIndex = Me.InnerList.Count - 1 Then
                    Me.Add(oNewGroup)
                Else
                    Me.InnerList.Insert(nGroupIndex + 1, oNewGroup)
                    oNewGroup.SetParentBar(Me.m_oNetExplorerBar)
                End If
            Else
                Throw New ArgumentException("Group is not defined in collection.")
            End If
        End Sub
        Public Sub InsertBefore(ByVal oGroup As ExplorerBarGroup, ByVal oNewGroup As ExplorerBarGroup)
            Dim nGroupIndex As Integer = Me.InnerList.IndexOf(oGroup)
            If nGroupIndex > -1 Then
                ' Inserting at the anchor's own index moves the anchor and everything after it
                ' down by one.
                Me.InnerList.Insert(nGroupIndex, oNewGroup)
                oNewGroup.SetParentBar(Me.m_oNetExplorerBar)
            Else
                Throw New ArgumentException("Group is not defined in collection.")
            End If
        End Sub
        ''' <summary>
        ''' The CollectionBase hooks from here down run only for changes made through its IList
        ''' members, not for the InnerList calls in the other methods.
        ''' </summary>
        Protected Overrides Sub OnClearComplete()
            If Not Me.m_oNetExplorerBar Is Nothing Then
                Me.m_oNetExplorerBar.RecalculateLayout()
            End If
        End Sub
        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
            MyBase.OnInsert(index, value)
            Dim oGroup As ExplorerBarGroup = CType(value, ExplorerBarGroup)
            ' The flag is cleared on first use, so a group gets a default title at most once. The
            ' count is read before the item is stored, so inserting into a list of two groups
            ' names it "Group 3".
            If oGroup.m_NeedsDefaultText Then
                oGroup.m_NeedsDefaultText = False
                If oGroup.Text = "" Then
                    oGroup.Text = "Group " + (Me.Count + 1).ToString
                End If
            End If
            oGroup = Nothing
        End Sub
        Protected Overrides Sub OnInsertComplete(ByVal Index As Integer, _
                                                 ByVal Value As Object)
            CType(Value, ExplorerBarGroup).SetParentBar(Me.m_oNetExplorerBar)
        End Sub
        Protected Overrides Sub OnRemoveComplete(ByVal Index As Integer, _
                                ByVal value As Object)
            ' A group removed through IList is disposed here, matching what Remove does directly.
            CType(value, ExplorerBarGroup).Dispose()
        End Sub
        Protected Overrides Sub OnSetComplete(ByVal Index As Integer, _
                ByVal OldValue As Object, ByVal NewValue As Object)
            CType(NewValue, ExplorerBarGroup).SetParentBar(Me.m_oNetExplorerBar)
        End Sub
        Private Sub PerformDispose()
            ' The bar reference is dropped before the clear, so the groups are disposed with the
            ' collection already detached from its bar.
            If Not Me.m_oNetExplorerBar Is Nothing Then
                Me.m_oNetExplorerBar = Nothing
            End If
            Me.Clear()
        End Sub
        ''' <summary>
        ''' If no group has the key, the indexer returns Nothing. Remove(Nothing) then fails the
        ''' Contains check and throws ArgumentException.
        ''' </summary>
        Public Sub Remove(ByVal Key As String)
            Me.Remove(Me(Key))
        End Sub
        ''' <summary>
        ''' ByRef lets the method set the caller's variable to Nothing after the group is disposed.
        ''' </summary>
        Public Sub Remove(ByRef oGroup As ExplorerBarGroup)
            If Me.InnerList.Contains(oGroup) Then
                Me.InnerList.Remove(oGroup)
                oGroup.Dispose()
                oGroup = Nothing
            Else
                Throw New ArgumentException("Group is not defined in collection", _
                                            "ExplorerBarGroupNotExistsException")
            End If
        End Sub
        ''' <summary>
        ''' An index outside the list is rejected by the inner list's own indexer.
        ''' IndexOutOfRangeException is thrown only when the slot holds Nothing.
        ''' </summary>
        Public Sub RemoveAt(ByVal Index As Integer)
            Dim oGroup As ExplorerBarGroup = CType(Me.InnerList(Index), _
                        ExplorerBarGroup)
            If Not oGroup Is Nothing Then
                Me.Remove(oGroup)
            Else
                Throw New IndexOutOfRangeException
            End If
        End Sub
        ''' <summary>
        ''' Reorders only the inner list with the given comparer. Nothing here informs the parent
        ''' bar.
        ''' </summary>
        Public Sub Sort(ByVal comparer As IComparer)
            Me.InnerList.Sort(comparer)
        End Sub
        ''' <summary>
        ''' Shadowed as Friend, so code outside the assembly cannot read or set the capacity through
        ''' this class.
        ''' </summary>
        Friend Shadows Property Capacity() As Integer
            Get
                Return MyBase.Capacity
            End Get
            Set(ByVal value As Integer)
                MyBase.Capacity = value
            End Set
        End Property
        <Description("Gets the ExplorerBarItem object in the group at the specified index.")> _
        Default Public ReadOnly Property Item(ByVal Index As Integer) As ExplorerBarGroup
            Get
                Return CType(Me.InnerList(Index), ExplorerBarGroup)
            End Get
        End Property
        ''' <summary>
        ''' The match is case-sensitive, and Nothing is returned when no key matches.
        ''' </summary>
        <Description("Gets the ExlorerBarItem object in the group with the specified key.")> _
        Default Public ReadOnly Property Item(ByVal Key As String) As ExplorerBarGroup
            Get
                Dim oGroup As ExplorerBarGroup
                For Each oGroup In Me.InnerList
                    If oGroup.Key.Equals(Key) Then
                        Return oGroup
                    End If
                Next
                Return Nothing
            End Get
        End Property

    End Class

End Namespace

#End Region
