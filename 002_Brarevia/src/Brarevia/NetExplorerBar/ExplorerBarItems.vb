' Holds the ExplorerBarItem entries of one ExplorerBar and keeps every entry bound to that owner.
' Items come in through the Add overloads, AddRange and the Insert methods, each of which stores
' the item and then calls SetExplorerBar with the current owner. SetOwner rebinds all stored items
' when the owner is set or changes. Removal goes through Remove, which disposes the item, and
' Clear and Dispose reuse that path. The Friend search methods walk the list forwards or backwards
' from a given item so the owner can move focus between items that report CanFocus.
Option Explicit On
Option Strict On
Imports System.ComponentModel

Namespace Brarevia.NetExplorerBar

<Serializable()> Public Class ExplorerBarItems
    Inherits CollectionBase
    Implements IDisposable

    ''' <summary>
    ''' Owner shared by every item in the list. It is excluded from serialization, so after
    ''' deserialization it stays Nothing until SetOwner runs.
    ''' </summary>
    <NonSerialized()> Private moExplorerBar As ExplorerBar = Nothing


    Friend Sub New()

    End Sub


#Region "Properties"


    <Description("Gets the ExplorerBarItem at the specified index.")> _
    Default Public ReadOnly Property Item(ByVal Index As Integer) As ExplorerBarItem
        Get
            Return CType(InnerList.Item(Index), ExplorerBarItem)
        End Get
    End Property

    ''' <summary>
    ''' Matches keys with case-sensitive Equals, unlike IndexOf(String), which compares upper-cased
    ''' keys. When nothing matches, the getter ends without a Return and yields Nothing.
    ''' </summary>
    <Description("Gets the ExplorerBarItem with specified key.")> _
    Default Public ReadOnly Property Item(ByVal key As String) As ExplorerBarItem
        Get
            For Each oExplorerBarItem As ExplorerBarItem In InnerList
                If oExplorerBarItem.Key.Equals(key) Then
                    Return oExplorerBarItem
                End If
            Next
        End Get
    End Property


    Friend Shadows Property Capacity() As Integer
        Get
            Return MyBase.Capacity
        End Get
        Set(ByVal Value As Integer)
            MyBase.Capacity = Value
        End Set
    End Property

#End Region


#Region "Methods"


    Public Function Contains(ByVal oGroupItem As ExplorerBarItem) As Boolean

        Return InnerList.Contains(oGroupItem)

    End Function

    Public Function ExplorerBar() As ExplorerBar

        Return moExplorerBar

    End Function

    ''' <summary>
    ''' Scans from index 0 and returns the first item whose CanFocus is True, or Nothing when the
    ''' list is empty or no item can take focus. FindLastFocusable does the same from the last
    ''' index.
    ''' </summary>
    Friend Function FindFirstFocusable() As ExplorerBarItem

        Dim oItem As ExplorerBarItem = Nothing

        For i As Integer = 0 To InnerList.Count - 1
            Dim oExplorerBarItem As ExplorerBarItem = DirectCast(InnerList(i), ExplorerBarItem)
            If Not oExplorerBarItem.CanFocus Then
                Continue For
            End If
            oItem = oExplorerBarItem
            Exit For
        Next

        Return oItem

    End Function

    Friend Function FindLastFocusable() As ExplorerBarItem

        Dim oItem As ExplorerBarItem = Nothing

        For i As Integer = InnerList.Count - 1 To 0 Step -1
            Dim oExplorerBarItem As ExplorerBarItem = DirectCast(InnerList(i), ExplorerBarItem)
            If Not oExplorerBarItem.CanFocus Then
                Continue For
            End If
            oItem = oExplorerBarItem
            Exit For
        Next

        Return oItem

    End Function

    ''' <summary>
    ''' Matches oItemOrg by reference and returns the item directly after it. For [A, B, C], B gives
    ''' C. C, or an item not in the list, gives Nothing because the loop ends before a match is
    ''' followed by another item.
    ''' </summary>
    Friend Function GetNextItem(ByVal oItemOrg As ExplorerBarItem) As ExplorerBarItem

        Dim bFound As Boolean = False
        Dim oItemNext As ExplorerBarItem = Nothing

        For i As Integer = 0 To InnerList.Count - 1

            Dim oItem As ExplorerBarItem = DirectCast(InnerList(i), ExplorerBarItem)

            If bFound Then
                oItemNext = oItem
                Exit For
            End If

            If oItem IsNot oItemOrg Then
                Continue For
            End If

            bFound = True

        Next

        Return oItemNext

    End Function

    ''' <summary>
    ''' Mirror of GetNextItem walking from the end: for [A, B, C], B gives A, and A gives Nothing.
    ''' </summary>
    Friend Function GetPreviousItem(ByVal oItemOrg As ExplorerBarItem) As ExplorerBarItem

        Dim bFound As Boolean = False
        Dim oItemPrev As ExplorerBarItem = Nothing

        For i As Integer = InnerList.Count - 1 To 0 Step -1

            Dim oItem As ExplorerBarItem = DirectCast(InnerList(i), ExplorerBarItem)

            If Not bFound Then
                If oItem Is oItemOrg Then
                    bFound = True
                End If
            Else
                oItemPrev = oItem
                Exit For
            End If

        Next

        Return oItemPrev

    End Function

    ''' <summary>
    ''' After finding oItemOrg while walking backwards, skips items that cannot take focus. For [A,
    ''' B, C] where only B refuses focus, C gives A. There is no wrap-around, so the first focusable
    ''' item gives Nothing.
    ''' </summary>
    Friend Function FindPreviousFocusable(ByVal oItemOrg As ExplorerBarItem) As ExplorerBarItem

        Dim bFound As Boolean = False
        Dim oItemPrev As ExplorerBarItem = Nothing

        For i As Integer = InnerList.Count - 1 To 0 Step -1
            Dim oItem As ExplorerBarItem = DirectCast(InnerList(i), ExplorerBarItem)

            If bFound Then
                If Not oItem.CanFocus Then
                    Continue For
                End If
                oItemPrev = oItem
                Exit For
            End If

            If oItem IsNot oItemOrg Then
                Continue For
            End If

            bFound = True
        Next

        Return oItemPrev

    End Function

    Public Function IndexOf(ByVal oItem As ExplorerBarItem) As Integer

        Return InnerList.IndexOf(oItem)

    End Function

    ''' <summary>
    ''' Compares upper-cased keys, so "home" and "Home" both match. Returns -1 when no key matches.
    ''' </summary>
    Public Function IndexOf(ByVal sKey As String) As Integer

        For i As Integer = 0 To InnerList.Count - 1
            If Item(i).Key.ToUpper = sKey.ToUpper Then Return i
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Forward counterpart of FindPreviousFocusable: returns the first focusable item after
    ''' oItemOrg, or Nothing when none follows it.
    ''' </summary>
    Friend Function FindNextFocusable(ByVal oItemOrg As ExplorerBarItem) As ExplorerBarItem

        Dim bFound As Boolean = False
        Dim oItemNext As ExplorerBarItem = Nothing

        For i As Integer = 0 To InnerList.Count - 1
            Dim oItem As ExplorerBarItem = DirectCast(InnerList(i), ExplorerBarItem)

            If bFound Then
                If Not oItem.CanFocus Then
                    Continue For
                End If
                oItemNext = oItem
                Exit For
            End If

            If oItem IsNot oItemOrg Then
                Continue For
            End If

            bFound = True
        Next

        Return oItemNext

    End Function


#Region "Interface: IDisposable"


    ''' <summary>
    ''' Detaches the owner, then removes and disposes every item through Clear.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        UnBindFromExplorerBar()
        System.GC.SuppressFinalize(Me)
    End Sub


#End Region


#End Region


#Region "Public Methods"


#Region "Add"


    ''' <summary>
    ''' Each Add overload appends through InnerList, which does not raise the CollectionBase
    ''' OnInsert hooks, so the item is bound to the owner here. Before SetOwner runs, the owner is
    ''' Nothing and SetOwner binds the items later.
    ''' </summary>
    Public Sub Add()

        Dim oItem As New ExplorerBarItem
        InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal sText As String)

        Dim oItem As New ExplorerBarItem(sText)
        Dim i As Integer = InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal sText As String, ByVal sKey As String)

        Dim oItem As New ExplorerBarItem(sText, sKey)
        Dim i As Integer = InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal sText As String, ByVal sKey As String, ByVal oImage As System.Drawing.Image)

        Dim oItem As New ExplorerBarItem(sText, sKey, oImage)
        Dim i As Integer = InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum)

        Dim oItem As New ExplorerBarItem(eItemType)
        InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum, ByVal sText As String)

        Dim oItem As New ExplorerBarItem(eItemType, sText)
        Dim i As Integer = InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum, ByVal sText As String, ByVal sKey As String)

        Dim oItem As New ExplorerBarItem(eItemType, sText, sKey)
        Dim i As Integer = InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum, ByVal sText As String, ByVal sKey As String, ByVal oImage As System.Drawing.Image)

        Dim oItem As New ExplorerBarItem(eItemType, sText, sKey, oImage)
        Dim i As Integer = InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    Public Sub Add(ByVal oItem As ExplorerBarItem)

        InnerList.Add(oItem)
        oItem.SetExplorerBar(moExplorerBar)

    End Sub

    ''' <summary>
    ''' Appends and binds the items one at a time in array order.
    ''' </summary>
    Public Sub AddRange(ByVal oItems() As ExplorerBarItem)

        For Each oItem As ExplorerBarItem In oItems
            InnerList.Add(oItem)
            oItem.SetExplorerBar(moExplorerBar)
        Next

    End Sub


#End Region


    ''' <summary>
    ''' Removes from the last index so no remaining item shifts. Each pass goes through Remove,
    ''' which disposes the item, and the loop ends when Count reaches zero.
    ''' </summary>
    Public Sub Clear()

        Do While Me.Count <> 0
            Remove(Item(Me.Count - 1))
        Loop

    End Sub

    ''' <summary>
    ''' For [A, B, C], InsertAfter(B, X) finds index 1 and inserts at 2, giving [A, B, X, C]. When
    ''' itemAfter is last, the item is appended through Add instead.
    ''' </summary>
    Public Sub InsertAfter(ByVal itemAfter As ExplorerBarItem, ByVal itemNew As ExplorerBarItem)

        Dim iPos As Integer = InnerList.IndexOf(itemAfter)

        If iPos > -1 Then
            If iPos = InnerList.Count - 1 Then
                Add(itemNew)
            Else
                InnerList.Insert(iPos + 1, itemNew)
                itemNew.SetExplorerBar(moExplorerBar)
            End If
        Else
            ' itemAfter must already be in the list, otherwise nothing is inserted.
            Throw New ArgumentException(My.Resources.explorerbar_cantinsertitem)
        End If

    End Sub

    ''' <summary>
    ''' Inserts at itemBefore's index, moving it and every later item one place down. Throws
    ''' ArgumentException when itemBefore is absent.
    ''' </summary>
    Public Sub InsertBefore(ByVal itemBefore As ExplorerBarItem, ByVal itemNew As ExplorerBarItem)

        Dim iPos As Integer = InnerList.IndexOf(itemBefore)

        If iPos > -1 Then
            InnerList.Insert(iPos, itemNew)
            itemNew.SetExplorerBar(moExplorerBar)
        Else
            Throw New ArgumentException(My.Resources.explorerbar_cantinsertitem)
        End If

    End Sub

#End Region


#Region "Protected Methods"


    ''' <summary>
    ''' Runs only when the list is cleared through the CollectionBase IList path, not through the
    ''' Clear method above. Asks the owner to redraw when one is set.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()

        If Not moExplorerBar Is Nothing Then moExplorerBar.RequestRedraw()

    End Sub

    ''' <summary>
    ''' Reached only for inserts made through the IList interface. The item is not yet in the list,
    ''' so Count is the size before the insert: with two items present, an empty-text item becomes
    ''' "Item 3". m_NeedsDefaultText is cleared first, so the default is applied at most once per
    ''' item.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)

        MyBase.OnInsert(index, value)

        Dim oExplorerBarItem As ExplorerBarItem = CType(value, ExplorerBarItem)

        If oExplorerBarItem.m_NeedsDefaultText Then
            oExplorerBarItem.m_NeedsDefaultText = False
            If oExplorerBarItem.Text = "" Then
                oExplorerBarItem.Text = "Item " & (Me.Count + 1).ToString
            End If
        End If

        oExplorerBarItem = Nothing

    End Sub

    ''' <summary>
    ''' Binds items inserted through the IList path, which the Add methods bind directly.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)

        CType(value, ExplorerBarItem).SetExplorerBar(moExplorerBar)

    End Sub

    ''' <summary>
    ''' Disposes items removed through the IList path. The Remove methods here dispose their items
    ''' themselves.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)

        CType(value, ExplorerBarItem).Dispose()

    End Sub

    ''' <summary>
    ''' Binds the replacing item when a slot is assigned through the IList indexer. The replaced
    ''' item is not touched.
    ''' </summary>
    Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)

        CType(newValue, ExplorerBarItem).SetExplorerBar(moExplorerBar)

    End Sub


#End Region


#Region "Private Methods"


    ''' <summary>
    ''' Drops the owner reference before clearing, so the items are removed while the collection no
    ''' longer points at an owner.
    ''' </summary>
    Private Sub UnBindFromExplorerBar()

        If Not moExplorerBar Is Nothing Then moExplorerBar = Nothing
        Clear()

    End Sub


#End Region


#Region "Friend Methods"


    ''' <summary>
    ''' oItem is ByRef, so the caller's variable is set to Nothing after the item is removed and
    ''' disposed. An item not in the list raises ArgumentException. Removing through InnerList skips
    ''' OnRemoveComplete, so Dispose is called here.
    ''' </summary>
    Public Sub Remove(ByRef oItem As ExplorerBarItem)

        If InnerList.Contains(oItem) Then
            InnerList.Remove(oItem)
            oItem.Dispose()
            oItem = Nothing
        Else
            Throw New ArgumentException(My.Resources.explorerbar_itemdoesnotexistsincollection)
        End If

    End Sub

    ''' <summary>
    ''' An unknown key makes Item(Key) yield Nothing, and Remove rejects that with
    ''' ArgumentException.
    ''' </summary>
    Public Sub Remove(ByVal Key As String)

        Remove(Item(Key))

    End Sub


    ''' <summary>
    ''' An index outside the list fails inside InnerList.Item before the check.
    ''' IndexOutOfRangeException is thrown only for a slot that holds Nothing.
    ''' </summary>
    Public Sub RemoveAt(ByVal Index As Integer)

        Dim oItem As ExplorerBarItem = CType(Me.InnerList.Item(Index), ExplorerBarItem)
        If Not oItem Is Nothing Then
            Remove(oItem)
        Else
            Throw New System.IndexOutOfRangeException(My.Resources.explorerbar_itemdoesnotexistsincollection)
        End If

    End Sub

    ''' <summary>
    ''' Stores the owner and rebinds every current item to it. Passing Nothing detaches them all.
    ''' </summary>
    Friend Sub SetOwner(ByVal oExplorerBar As ExplorerBar)

        moExplorerBar = oExplorerBar
        For Each oExplorerBarItem As ExplorerBarItem In Me.InnerList
            oExplorerBarItem.SetExplorerBar(moExplorerBar)
        Next

    End Sub


#End Region


    ''' <summary>
    ''' Reorders the list in place with the given comparer. Item bindings stay unchanged and no
    ''' redraw is requested here.
    ''' </summary>
    Public Sub Sort(ByVal comparer As System.Collections.IComparer)

        InnerList.Sort(comparer)

    End Sub

End Class

End Namespace
