Namespace Brarevia.NetExplorerBar
<Serializable()> _
Public Class ExplorerBarGroups
    Inherits System.Collections.CollectionBase
    Implements IDisposable ' to allow deterministic release of resources

#Region " Class Member Declarations "
    ''' <summary>
    ''' The panel link is not serialized, so after deserialization, after Dispose, or when built
    ''' through the Friend constructor it is Nothing, and every SetParent call here then passes
    ''' Nothing.
    ''' </summary>
    <NonSerialized()> Private m_oExporerBarContainer As ExplorerBar = Nothing
#End Region

#Region "Constructors "
    Friend Sub New()
    End Sub
    Public Sub New(ByVal oNetExporerBar As ExplorerBar)
        m_oExporerBarContainer = oNetExporerBar
    End Sub
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Return a Boolean value indicating whether the specified  ExplorerBarItem
    ''' object is contained in the collection.
    ''' </summary>
    ''' <param name="oGroup">The ExplorerBarGroup object for which to search.</param>
    ''' <returns>
    ''' True if the object is present; otherwise, False.
    ''' </returns>
    Public Function Contains(ByVal oGroup As ExplorerBarGroup) As Boolean
        Return InnerList.Contains(oGroup)
    End Function
    ''' <summary>
    ''' returns the ExplorerBarControl contains the ExplorerBarGroups collection
    ''' </summary>
    Public Function ExplorerBar() As ExplorerBar
        Return m_oExporerBarContainer
    End Function

    Friend Function FindGroupByItem(ByVal oItem As ExplorerBarItem) As ExplorerBarGroup
        Dim oFoundGr As ExplorerBarGroup = Nothing

        ' Returns the first group whose Items holds oItem, or Nothing when no group does.
        For Each oGr As ExplorerBarGroup In InnerList
            If oGr.Items.Contains(oItem) = True Then
                oFoundGr = oGr
                Exit For
            End If
        Next

        Return oFoundGr
    End Function


    Friend Function GetNextGroup(ByVal oGroup As ExplorerBarGroup) As ExplorerBarGroup
        Dim i As Integer, oNextGr As ExplorerBarGroup = Nothing
        Dim oCurrentGr As ExplorerBarGroup
        ' Returns Nothing when oGroup is last or not in the collection.
        For i = 0 To InnerList.Count - 1
            oCurrentGr = CType(InnerList.Item(i), ExplorerBarGroup)
            If oCurrentGr Is oGroup Then
                If i < InnerList.Count() - 1 Then oNextGr = CType(InnerList.Item(i + 1), ExplorerBarGroup)
                Exit For
            End If
        Next
        Return oNextGr
    End Function
    Friend Function GetPreviousGroup(ByVal oGroup As ExplorerBarGroup) As ExplorerBarGroup
        Dim i As Integer, oPrevGr As ExplorerBarGroup = Nothing
        Dim oCurrentGr As ExplorerBarGroup
        Dim nCount As Integer = InnerList.Count() - 1
        ' Returns Nothing when oGroup is first or not in the collection.
        For i = 0 To nCount
            oCurrentGr = CType(InnerList.Item(i), ExplorerBarGroup)
            If oCurrentGr Is oGroup Then
                If i > 0 Then oPrevGr = CType(InnerList.Item(i - 1), ExplorerBarGroup)
                Exit For
            End If
        Next

        Return oPrevGr
    End Function

    ''' <summary>
    ''' Return the zero-based index of the given object.
    ''' </summary>
    ''' <param name="oGroup">The ExplorerBarGroup object to locate.</param>
    ''' <returns>
    ''' The zero-based index of the object in the collection; -1 if not present.
    ''' </returns>
    Public Function IndexOf(ByVal oGroup As ExplorerBarGroup) As Integer
        Return InnerList.IndexOf(oGroup)
    End Function

    ''' <summary>
    ''' Return the zero-based index of the object with the given key.
    ''' </summary>
    ''' <param name="sKey">The key of the object to locate.</param>
    ''' <returns>
    ''' The zero-based index of the object in the collection; -1 if not present.
    ''' </returns>
    Public Function IndexOf(ByVal sKey As String) As Integer
        Dim i As Integer
        For i = 0 To InnerList.Count - 1 Step 1
            ' Keys are compared after ToUpper, so sKey must not be Nothing.
            If (((CType(InnerList.Item(i), ExplorerBarGroup)).Key.ToUpper() = sKey.ToUpper())) Then
                Return i
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Add a new ExplorerBarGroup object to end of the group collection.
    ''' </summary>
    Public Sub Add()
        Dim oGrp As New ExplorerBarGroup
        Dim i As Integer = InnerList.Add(oGrp)
        oGrp.SetParent(m_oExporerBarContainer)
    End Sub

    ''' <summary>
    ''' Add a new ExplorerBarGroup object to end of the group collection.
    ''' </summary>
    ''' <param name="sText">Text/Header to display in the group.</param>
    Public Sub Add(ByVal sText As String)
        Dim oGrp As New ExplorerBarGroup(sText)
        InnerList.Add(oGrp)
        oGrp.SetParent(m_oExporerBarContainer)
    End Sub

    ''' <summary>
    ''' Add a new ExplorerBarGroup object to the group collection.
    ''' </summary>
    ''' <param name="sText">Header Text</param>
    ''' <param name="sKey">Key to access the group collection programmatically.</param>
    Public Sub Add(ByVal sText As String, ByVal sKey As String)
        Dim oGrp As New ExplorerBarGroup(sText, sKey)
        Dim i As Integer = InnerList.Add(oGrp)
        oGrp.SetParent(m_oExporerBarContainer)
    End Sub

    ''' <summary>
    ''' Add a new ExplorerBarGroup object to the group collection.
    ''' </summary>
    ''' <param name="sText">Header Text</param>
    ''' <param name="sKey">Key to access the group collection programmatically.</param>
    ''' <param name="oTitleImage">An image to display in the title bar.</param>
    Public Sub Add(ByVal sText As String, ByVal sKey As String, ByVal oTitleImage As Image)
        Dim oGrp As New ExplorerBarGroup(sText, sKey, oTitleImage)
        InnerList.Add(oGrp)
        oGrp.SetParent(m_oExporerBarContainer)
    End Sub


    ''' <summary>
    ''' Add a ExplorerBarGroup object to the group collection.
    ''' </summary>
    ''' <param name="oGroup">The ExplorerBarGroup object to add.</param>
    Public Sub Add(ByVal oGroup As ExplorerBarGroup)
        Dim i As Integer = InnerList.Add(oGroup)
        oGroup.SetParent(m_oExporerBarContainer)
    End Sub


    ''' <summary>
    ''' Add a group of ExplorerBarGroup objects to group collection.
    ''' </summary>
    ''' <param name="oGroups">An array of ExplorerBarGroup objects to add.</param>
    Public Sub AddRange(ByVal oGroups() As ExplorerBarGroup)
        Dim oGroup As ExplorerBarGroup
        For Each oGroup In oGroups
            Dim i As Integer = InnerList.Add(oGroup)
            oGroup.SetParent(m_oExporerBarContainer)
        Next
    End Sub

    ''' <summary>
    ''' Remove all ExplorerBarGroup objects from the group collection.
    ''' </summary>
    Public Shadows Sub Clear()
        ' This removes from the end so no remaining element shifts. Each group goes through
        ' Remove, which disposes it. Because InnerList.Remove is used, OnClearComplete does not
        ' run and no relayout is requested from this method.
        Do While Me.Count <> 0
            Me.Remove(Me(Me.Count - 1))
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This empties the collection, so every group still held is disposed.
        PerformDispose()
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Add the new ExplorerBarGroup object after the specified ExplorerBarGroup object.
    ''' </summary>
    ''' <param name="oGroup">The existing ExplorerBarGroup object.</param>
    ''' <param name="oNewGroup">The object to add to collection.</param>
    ''' <remarks>If the object specified by <i>sGroup</i> does not exist in the
    ''' collection, then an exception is thrown.</remarks>
    Public Sub InsertAfter(ByVal oGroup As ExplorerBarGroup, ByVal oNewGroup As ExplorerBarGroup)
        ' A group that is absent, including Nothing, gives -1 and the ArgumentException below.
        ' When the anchor is last, the new group is appended through Add.
        Dim i As Integer = InnerList.IndexOf(oGroup)
        If i > (-1) Then
            If i = InnerList.Count - 1 Then
                Me.Add(oNewGroup)
            Else
                InnerList.Insert(i + 1, oNewGroup)
                oNewGroup.SetParent(m_oExporerBarContainer)
            End If
        Else
            Throw New ArgumentException(ND_Strings.get_NonExistentItem())
        End If
    End Sub


    ''' <summary>
    ''' Add the new ExplorerBarGroup object before the specified ExplorerBarGroup object.
    ''' </summary>
    ''' <param name="oGroup">The existing ExplorerBarGroup object.</param>
    ''' <param name="oNewGroup">The group to add to collection.</param>
    ''' <remarks>If the object specified by <i>sGroup</i> does not exist in the
    ''' collection, then an exception is thrown.</remarks>
    Public Sub InsertBefore(ByVal oGroup As ExplorerBarGroup, ByVal oNewGroup As ExplorerBarGroup)
        ' Inserting at the anchor's own index pushes the anchor one place down.
        Dim i As Integer = InnerList.IndexOf(oGroup)
        If i > (-1) Then
            InnerList.Insert(i, oNewGroup)
            oNewGroup.SetParent(m_oExporerBarContainer)
        Else
            Throw New ArgumentException(ND_Strings.get_NonExistentItem())
        End If
    End Sub

    ''' <summary>
    ''' Perform additional custom processes after clearing the contents of the
    ''' collection.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        ' This runs only when the base CollectionBase.Clear is reached, for example through
        ' IList.Clear, and not from the shadowing Clear above.
        If Not (m_oExporerBarContainer Is Nothing) Then
            m_oExporerBarContainer.RecalculateLayout()
        End If
    End Sub

    ''' <summary>
    ''' Perform additional custom processes before inserting a new element into the
    ''' collection.
    ''' </summary>
    ''' <param name="index">The zero-based index at which to insert value.</param>
    ''' <param name="value">The new value of the element at index.</param>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        MyBase.OnInsert(index, value)
        ' OnInsert and the other On* hooks run only for inserts through the IList view (List). The
        ' Add and Insert methods here write to InnerList directly, skip these hooks, and call
        ' SetParent themselves.
        With CType(value, ExplorerBarGroup)

            ' The default name is given at most once per group, because the flag is reset here.
            ' The number is Count + 1 taken before the insert, so with 2 groups present an unnamed
            ' new group gets the default text followed by "3".
            If .m_NeedsDefaultText = True Then
                .m_NeedsDefaultText = False
                If .Text = "" Then _
                    .Text = ND_Strings.get_DefaultGroupText() & (Me.Count + 1).ToString()
            End If
        End With
    End Sub


    ''' <summary>
    ''' Perform additional custom processes after inserting a new element into the
    ''' collection.
    ''' </summary>
    ''' <param name="Index">The zero-based index at which to insert value.</param>
    ''' <param name="Value">The new value of the element at index.</param>
    Protected Overrides Sub OnInsertComplete(ByVal Index As Integer, ByVal Value As Object)
        DirectCast(Value, ExplorerBarGroup).SetParent(m_oExporerBarContainer)
    End Sub

    ''' <summary>
    ''' Perform additional custom processes when removing an element from the
    ''' collection.
    ''' </summary>
    ''' <param name="Index">The zero-based index at which value can be found.</param>
    ''' <param name="value">The value of the element to remove from index.</param>
    Protected Overrides Sub OnRemoveComplete(ByVal Index As Integer, ByVal value As Object)
        ' This disposes a group removed through the IList view. The Remove overloads here dispose
        ' the group themselves.
        DirectCast(value, ExplorerBarGroup).Dispose()
    End Sub

    ''' <summary>
    ''' Perform additional custom processes when inserting a new element into the
    ''' collection.
    ''' </summary>
    ''' <param name="Index">The zero-based index at which to insert value.</param>
    ''' <param name="OldValue">The value to replace with newValue.</param>
    ''' <param name="NewValue">The new value of the element at index.</param>
    Protected Overrides Sub OnSetComplete(ByVal Index As Integer, ByVal OldValue As Object, ByVal NewValue As Object)
        ' A group replaced through the IList indexer gets the panel as parent. The old value is
        ' left as it is.
        DirectCast(NewValue, ExplorerBarGroup).SetParent(m_oExporerBarContainer)
    End Sub

    Private Sub PerformDispose()
        ' The panel reference is dropped before clearing, so any later OnClearComplete sees
        ' Nothing and skips the relayout.
        If Not m_oExporerBarContainer Is Nothing Then
            m_oExporerBarContainer = Nothing
        End If
        [Clear]()
    End Sub

    ''' <summary>
    ''' removes a ExplorerBarGroup object from the group collection.
    ''' </summary>
    ''' <param name="Key">The key of the object to remove.</param>
    Public Overloads Sub Remove(ByVal Key As String)
        ' Item(Key) returns Nothing when no key matches, so an unknown key ends in the
        ' ArgumentException of the object overload.
        Me.Remove(Me(Key))
    End Sub

    ''' <summary>
    ''' removes a ExplorerBarGroup object from the group collection.
    ''' </summary>
    ''' <param name="oGroup">The object to remove.</param>
    Public Overloads Sub Remove(ByRef oGroup As ExplorerBarGroup)
        ' Besides disposing the group, this sets the caller's variable to Nothing, because the
        ' parameter is ByRef. A group not in the list, including Nothing, raises
        ' ArgumentException.
        If (InnerList.Contains(oGroup)) Then
            InnerList.Remove(oGroup)
            oGroup.Dispose()
            oGroup = Nothing
        Else
            Throw New ArgumentException(ND_Strings.get_NonExistentItem(), ND_Strings.get_Key())
        End If
    End Sub

    ''' <summary>
    ''' The item at the specified index was removed from the collection.
    ''' </summary>
    ''' <param name="Index">The zero-based index at which value can be found.</param>
    Public Sub RemoveAt(ByVal Index As Integer)
        ' A bad index already throws from InnerList.Item. The IndexOutOfRangeException below is
        ' raised only for a Nothing element.
        Dim oGroup As ExplorerBarGroup = CType(InnerList.Item(Index), ExplorerBarGroup)
        If Not (oGroup Is Nothing) Then
            Me.Remove(oGroup)
        Else
            Throw New System.IndexOutOfRangeException(ND_Strings.get_IndexOutOfRange())
        End If
    End Sub

    ''' <summary>
    ''' Sorts the elements of a collection.
    ''' </summary>
    ''' <param name="comparer">The System.Collections.IComparer implementation
    ''' to use when comparing elements.</param>
    Public Sub Sort(ByVal comparer As IComparer)
        ' Sorting reorders InnerList only. No hook runs and no relayout is requested. A Nothing
        ' comparer makes ArrayList use each element's IComparable.
        InnerList.Sort(comparer)
    End Sub
#End Region


    ''' <summary>
    ''' Declared Friend, this hides the inherited public Capacity from code outside the assembly
    ''' that uses this type.
    ''' </summary>
    Friend Shadows Property Capacity() As Integer
        Get
            Return MyBase.Capacity
        End Get
        Set(ByVal Value As Integer)
            MyBase.Capacity = Value
        End Set
    End Property

#Region " Public Properties "
    ''' <summary>
    ''' Get the ExplorerBarItem object in the group at the specified index.
    ''' </summary>
    ''' <value>The index of the object.</value>
    ''' <returns>The indexed ExplorerBarItem object.</returns>
    <System.ComponentModel.Description("Gets the ExplorerBarItem object in the group at the specified index.")> _
    Default Public ReadOnly Property Item(ByVal Index As Integer) As ExplorerBarGroup
        Get
            Return CType(InnerList.Item(Index), ExplorerBarGroup)
        End Get
    End Property


    ''' <summary>
    ''' Get the ExlorerBarItem object in the group with the specified key.
    ''' </summary>
    ''' <value>The key of the group to get.</value>
    ''' <returns>The ExplorerBarGroup associated with the key; otherwise
    ''' a null reference (Nothing in Visual Basic).</returns>
    <System.ComponentModel.Description("Gets the ExlorerBarItem object in the group with the specified key.")> _
    Default Public ReadOnly Property Item(ByVal Key As String) As ExplorerBarGroup
        Get
            Dim oGroup As ExplorerBarGroup
            For Each oGroup In InnerList
                ' This match is case-sensitive, while IndexOf(String) ignores case, so "Main" and
                ' "MAIN" can give different results in the two lookups.
                If (oGroup.Key.Equals(Key)) Then
                    Return oGroup
                End If
            Next
            Return Nothing
        End Get
    End Property
#End Region
End Class
End Namespace
