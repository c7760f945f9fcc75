Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices

Namespace Brarevia.NetExplorerBar
    ''' <summary>
    ''' This class represents collection of <see cref = "ExplorerBarItem" />
    ''' that belong to one <see cref = "ExplorerBarGroup" />
    ''' </summary>    
    <Serializable()> _
    Public Class ExplorerBarItems
        Inherits System.Collections.CollectionBase
        Implements IDisposable

#Region "Constructor & Destructor"
        
        ''' <summary>
        ''' Initializes an instance of the <see cref = "ExplorerBarItems" />
        ''' class.
        ''' </summary>
        Friend Sub New()
        End Sub

#End Region

#Region "Variables"
        ''' <summary>
        ''' Reference to the owner of the object.
        ''' </summary>     			
        <NonSerialized()> Private oExplorerBar As ExplorerBar = Nothing
#End Region

#Region "Properties"
        ''' <summary>
        ''' Gets or sets the initial number of items this instance of an
        ''' <see cref = "ExplorerBarItems" /> can contain. 
        ''' </summary>
        Friend Shadows Property Capacity() As Integer
            Get
                Return MyBase.Capacity
            End Get
            Set(ByVal Value As Integer)
                MyBase.Capacity = Value
            End Set
        End Property

        ''' <summary>
        ''' This is indexer of the collection.
        ''' </summary>                                       
        <System.ComponentModel.Description( _
               "Gets the ExplorerBarItem at the specified index.")> Default _
        Public ReadOnly Property Item(ByVal Index As Integer) As ExplorerBarItem
            Get
                ' An Index outside 0 to Count - 1 throws ArgumentOutOfRangeException.
                Return CType(Me.InnerList.Item(Index), ExplorerBarItem)
            End Get
        End Property

        ''' <summary>
        ''' This is indexer of the collection based on the item's key.
        ''' </summary>       
        <System.ComponentModel.Description( _
               "Gets the ExplorerBarItem with specified key.")> Default _
        Public ReadOnly Property Item(ByVal key As String) As ExplorerBarItem
            Get
                For Each oItem As ExplorerBarItem In Me.InnerList
                    ' Exact, case-sensitive match. The first entry with the key wins, and Nothing
                    ' comes back when none matches.
                    If oItem.Key.Equals(key) Then
                        Return oItem
                    End If
                Next

                Return Nothing
            End Get
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Checks if <paramref name="oGroupItem" /> is already in the collection.
        ''' </summary>
        ''' <param name="oGroupItem">Group item to locate in the 
        '''                          <see cref = "ExplorerBarItems"/></param>
        ''' <returns>
        ''' True if <paramref name="oGroupItem" /> is found in the collection;
        ''' otherwise, false.
        ''' </returns>
        Public Function Contains(ByVal oGroupItem As ExplorerBarItem) As Boolean
            Return Me.InnerList.Contains(oGroupItem)
        End Function

        ''' <summary>
        ''' Gets the owner <see cref = "ExplorerBar"/> of the item
        ''' </summary>
        Public Function ExplorerBar() As ExplorerBar
            Return oExplorerBar
        End Function

        Friend Function FindFirstFocusable() As ExplorerBarItem
            Dim oFind As ExplorerBarItem = Nothing
            Dim i As Integer

            ' Nothing when the list is empty or no entry can take focus.
            For i = 0 To Me.InnerList.Count - 1
                Dim oTemp As ExplorerBarItem = CType(Me.InnerList(i), ExplorerBarItem)

                If oTemp.CanFocus Then
                    oFind = oTemp
                    Exit For
                End If
            Next

            Return oFind
        End Function

        Friend Function FindLastFocusable() As ExplorerBarItem
            Dim oFind As ExplorerBarItem = Nothing
            Dim i As Integer

            ' Scans from the end, so the last entry with CanFocus set wins. Nothing when none
            ' qualifies.
            For i = Me.InnerList.Count - 1 To 0 Step -1
                Dim oTemp As ExplorerBarItem = CType(Me.InnerList(i), ExplorerBarItem)

                If oTemp.CanFocus Then
                    oFind = oTemp
                    Exit For
                End If
            Next i

            Return oFind
        End Function

        Friend Function GetNextItem( _
                ByVal oCurrent As ExplorerBarItem) As ExplorerBarItem
            Dim bFound As Boolean = False
            Dim oFind As ExplorerBarItem = Nothing
            Dim i As Integer

            ' Returns the entry directly after oCurrent whether or not it can take focus. Nothing
            ' comes back when oCurrent is the last entry or is not in the list; there is no
            ' wrap-around.
            For i = 0 To Me.InnerList.Count - 1
                Dim oTemp As ExplorerBarItem = CType(Me.InnerList(i), ExplorerBarItem)

                If Not bFound Then
                    If oTemp Is oCurrent Then
                        bFound = True
                    End If

                    Continue For

                End If

                oFind = oTemp
                Exit For
            Next

            Return oFind
        End Function

        Friend Function GetPreviousItem( _
                ByVal oCurrent As ExplorerBarItem) As ExplorerBarItem
            Dim bFound As Boolean = False
            Dim oFind As ExplorerBarItem = Nothing

            ' Scans from the end and returns the entry directly before oCurrent, or Nothing when
            ' oCurrent is first or absent.
            For i As Integer = Me.InnerList.Count - 1 To 0 Step -1
                Dim oTemp As ExplorerBarItem = CType(Me.InnerList(i), ExplorerBarItem)

                If Not bFound Then
                    If oTemp Is oCurrent Then
                        bFound = True
                    End If

                    Continue For

                End If

                oFind = oTemp
                Exit For
            Next

            Return oFind
        End Function

        ''' <summary>
        ''' Locates the index of the specified ExplorerBarItem.
        ''' </summary>
        ''' <param name="oItem">
        ''' <see cref = "ExplorerBarItem" /> to find</param>
        ''' <returns>
        ''' Index of <paramref name="oItem" /> in the collection.
        ''' </returns>
        Public Function IndexOf(ByVal oItem As ExplorerBarItem) As Integer
            Return Me.InnerList.IndexOf(oItem)
        End Function

        ''' <summary>
        ''' Locates the index of the <see cref = "ExplorerBarItem" /> 
        ''' with a key
        ''' </summary>
        ''' <param name="sKey">key of item to find</param>
        ''' <returns>Index of item with key sKey.</returns>            
        Public Function IndexOf(ByVal sKey As String) As Integer
            For i As Integer = 0 To Me.InnerList.Count - 1
                ' Compares upper-cased keys, so this lookup ignores case. The key indexer and
                ' Remove(String) match exactly, so the two can disagree on the same key.
                If Me.Item(i).Key.ToUpper = sKey.ToUpper Then
                    Return i
                End If
            Next

            Return -1
        End Function

        Friend Function FindNextFocusable( _
                ByVal oCurrent As ExplorerBarItem) As ExplorerBarItem
            Dim bFound As Boolean = False
            Dim oFind As ExplorerBarItem = Nothing


            ' Skips entries after oCurrent that cannot take focus. With A, B (not focusable), C
            ' and oCurrent A, the result is C. The search never wraps to the start.
            For i As Integer = 0 To Me.InnerList.Count - 1
                Dim oTemp As ExplorerBarItem = CType(Me.InnerList(i), ExplorerBarItem)

                If Not bFound Then
                    If oTemp Is oCurrent Then
                        bFound = True
                    End If

                    Continue For

                End If

                If oTemp.CanFocus Then
                    oFind = oTemp
                    Exit For
                End If
            Next

            Return oFind
        End Function

        Friend Function FindPreviousFocusable( _
                ByVal oCurrent As ExplorerBarItem) As ExplorerBarItem
            Dim bFound As Boolean = False
            Dim oFind As ExplorerBarItem = Nothing

            ' Backward form of the search above: the nearest focusable entry before oCurrent, or
            ' Nothing.
            For i As Integer = Me.InnerList.Count - 1 To 0 Step -1
                Dim oTemp As ExplorerBarItem = CType(Me.InnerList(i), ExplorerBarItem)

                If Not bFound Then
                    If oTemp Is oCurrent Then
                        bFound = True
                    End If

                    Continue For

                End If

                If oTemp.CanFocus Then
                    oFind = oTemp
                    Exit For
                End If
            Next

            Return oFind
        End Function

        ''' <summary>
        ''' Adds new item to collection
        ''' </summary>
        Public Sub Add()
            Dim oNewItem As New ExplorerBarItem

            ' InnerList.Add skips the CollectionBase hooks, so OnInsert and OnInsertComplete never
            ' run here. The owner has to be set by hand, and an empty Text is kept rather than
            ' replaced by the numbered default.
            Dim iIndex As Integer = Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds new item with specified text to collection
        ''' </summary>
        ''' <param name="sText">Text of the item</param>
        Public Sub Add(ByVal sText As String)
            Dim oNewItem As New ExplorerBarItem(sText)
            Dim iIndex As Integer = Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds new item with specified text and key to collection
        ''' </summary>
        ''' <param name="sText">Text of the item</param>
        ''' <param name="sKey">Key of the item</param>
        Public Sub Add(ByVal sText As String, ByVal sKey As String)
            Dim oNewItem As New ExplorerBarItem(sText, sKey)
            Dim iIndex As Integer = Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds new item with specified text, image and key to collection
        ''' </summary>
        ''' <param name="sText">Text of the item</param>
        ''' <param name="sKey">Key of the item</param>
        ''' <param name="oImage">Image of the item</param>
        Public Sub Add(ByVal sText As String, _
                       ByVal sKey As String, _
                       ByVal oImage As System.Drawing.Image)
            Dim oNewItem As New ExplorerBarItem(sText, sKey, oImage)
            Dim iIndex As Integer = Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds new item with specified type to collection
        ''' </summary>
        Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum)
            Dim oNewItem As New ExplorerBarItem(eItemType)
            Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds new item with specified type and text to collection
        ''' </summary>
        ''' <param name="eItemType">Item's type</param>
        ''' <param name="sText">Text of the item</param>
        Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum, _
                       ByVal sText As String)
            Dim oNewItem As New ExplorerBarItem(eItemType, sText)
            Dim iIndex As Integer = Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds new item with specified type, text and key to collection
        ''' </summary>
        ''' <param name="eItemType">Item's type</param>
        ''' <param name="sText">Text of the item</param>
        ''' <param name="sKey">Key of the item</param>
        Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum, _
                       ByVal sText As String, _
                       ByVal sKey As String)
            Dim oNewItem As New ExplorerBarItem(eItemType, sText, sKey)
            Dim iIndex As Integer = Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds new item with specified type, text, image and key to collection
        ''' </summary>
        ''' <param name="eItemType">Item's type</param>
        ''' <param name="sText">Text of the item</param>
        ''' <param name="sKey">Key of the item</param>
        ''' <param name="oImage">Image of the item</param>
        Public Sub Add(ByVal eItemType As ExplorerBarItemTypeEnum, _
                       ByVal sText As String, _
                       ByVal sKey As String, _
                       ByVal oImage As System.Drawing.Image)
            Dim oNewItem As New ExplorerBarItem(eItemType, sText, sKey, oImage)
            Dim iIndex As Integer = Me.InnerList.Add(oNewItem)
            oNewItem.SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Adds existing group item to collection
        ''' </summary>
        ''' <param name="oItem">
        ''' <see cref = "ExplorerBarItem" /> added to collection</param>
        Public Sub Add(ByVal oItem As ExplorerBarItem)
            ' There is no duplicate check, so the same item can be added twice. IndexOf, Remove
            ' and the focus searches then act on its first occurrence.
            Me.InnerList.Add(oItem)
            oItem.SetOwner(oExplorerBar)
        End Sub

        Public Sub AddRange(ByVal oItems As ExplorerBarItem())
            For Each oItem As ExplorerBarItem In oItems
                Dim iIndex As Integer = Me.InnerList.Add(oItem)
                oItem.SetOwner(oExplorerBar)
            Next
        End Sub

        ''' <summary>
        ''' Clears content of collection
        ''' </summary>
        Public Overloads Sub Clear()
            ' Entries are taken from the end so no remaining entry has to shift. Each one goes
            ' through Remove and is disposed there. OnClearComplete is not raised by this loop; it
            ' runs only when the base IList Clear is used.
            Do While Me.Count <> 0
                Remove(Item(Me.Count - 1))
            Loop
        End Sub

        ''' <summary>
        ''' Unbind collection from <see cref = "ExplorerBar"/> and clear 
        ''' collection.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            UnBindFromExplorerBar()
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Inserts new existing group item after the specified one.
        ''' </summary>
        ''' <remarks>
        ''' If <paramref name="itemAfter" /> is not found in the collection
        ''' then ArgumentException is thrown.
        ''' </remarks>
        ''' <param name="itemAfter">item after which the new bar will be 
        '''                         inserted </param>
        ''' <param name="itemNew">item that will be inserted</param>            
        Public Overloads Sub InsertAfter(ByVal itemAfter As ExplorerBarItem, _
                                         ByVal itemNew As ExplorerBarItem)
            Dim iIndex As Integer = Me.InnerList.IndexOf(itemAfter)

            If iIndex > -1 Then
                ' When itemAfter is last, Add appends the item. Otherwise, for A, B, C and
                ' itemAfter B at index 1, itemNew goes to index 2, giving A, B, new, C.
                If iIndex = Me.InnerList.Count - 1 Then
                    ' if it is the last one then add item
                    Me.Add(itemNew)
                Else
                    ' otherwise insert at this position
                    Me.InnerList.Insert(iIndex + 1, itemNew)
                    itemNew.SetOwner(Me.oExplorerBar)
                End If
            Else
                Throw New ArgumentException( _
                    ExplorerBarHost.PackedStrings.ReadString(345))
            End If
        End Sub

        ''' <summary>
        ''' Inserts new existing group item before the specified one.
        ''' </summary>
        ''' <remarks>
        ''' If <paramref name="itemBefore" /> is not found in the collection
        ''' then ArgumentException is thrown.
        ''' </remarks>
        ''' <param name="itemBefore">Item before which the new item will be 
        '''                          inserted</param>
        ''' <param name="itemNew">item that will be inserted</param>            
        Public Sub InsertBefore(ByVal itemBefore As ExplorerBarItem, _
                                ByVal itemNew As ExplorerBarItem)
            Dim iIndex As Integer = Me.InnerList.IndexOf(itemBefore)

            If iIndex > -1 Then
                ' Inserting at itemBefore's own index pushes it one place right. For A, B, C and
                ' itemBefore B, the result is A, new, B, C.
                Me.InnerList.Insert(iIndex, itemNew)
                itemNew.SetOwner(Me.oExplorerBar)
            Else
                Throw New ArgumentException( _
                    ExplorerBarHost.PackedStrings.ReadString(345))
            End If
        End Sub

        ''' <summary>
        ''' Overrides default handler for collection. It will call
        ''' <see cref = "ExplorerBar.RequestRedraw" /> method.
        ''' </summary>
        Protected Overrides Sub OnClearComplete()
            ' Raised only by a clear through the base IList. The Clear in this class removes
            ' entries one at a time and does not reach here.
            If Not Me.oExplorerBar Is Nothing Then
                Me.oExplorerBar.RequestRedraw()
            End If
        End Sub

        ''' <summary>
        ''' Runs only for inserts made through the List view of CollectionBase. Every Add, AddRange
        ''' and Insert method in this class writes to InnerList and never reaches it.
        ''' </summary>
        Protected Overrides Sub OnInsert(ByVal index As Integer, _
                                         ByVal value As Object)
            ' Call the base class version to continue processing.
            MyBase.OnInsert(index, value)

            Dim oExplorerBarItem As ExplorerBarItem = _
                DirectCast(value, ExplorerBarItem)

            If oExplorerBarItem.m_NeedsDefaultText Then
                oExplorerBarItem.m_NeedsDefaultText = False

                ' Count is read before the insert, so with two entries already present the new one
                ' gets the stored prefix followed by "3". The default is applied only once, while
                ' m_NeedsDefaultText is still set.
                If oExplorerBarItem.Text = "" Then
                    oExplorerBarItem.Text = ExplorerBarHost.PackedStrings.ReadString( _
                        400) + (Me.Count + 1).ToString

                End If
            End If

            oExplorerBarItem = Nothing
        End Sub

        ''' <summary>
        ''' Overrides default handler for collection. It binds the inserted
        ''' item to the owner <see cref = "ExplorerBar" />.
        ''' </summary>
        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, _
                                                 ByVal value As Object)
            ' Binds entries inserted through the List view. The methods in this class set the
            ' owner themselves after writing to InnerList.
            CType(value, ExplorerBarItem).SetOwner(oExplorerBar)
        End Sub

        ''' <summary>
        ''' Overrides default handler for collection. It disposes the
        ''' removed item.
        ''' </summary>
        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, _
                                                 ByVal value As Object)
            ' Runs only for removals made through the List view. Remove and RemoveAt in this class
            ' dispose the entry themselves.
            CType(value, ExplorerBarItem).Dispose()
        End Sub

        ''' <summary>
        ''' Overrides default handler for collection. It binds the new
        ''' item to the owner <see cref = "ExplorerBar" />.
        ''' </summary>
        Protected Overrides Sub OnSetComplete(ByVal index As Integer, _
                                              ByVal oldValue As Object, _
                                              ByVal newValue As Object)
            ' Replacing an entry through the List view binds the new entry to the current owner.
            CType(newValue, ExplorerBarItem).SetOwner(oExplorerBar)
        End Sub

        Private Sub UnBindFromExplorerBar()
            ' The owner is dropped first, and Clear then removes and disposes every entry. A
            ' disposed collection is therefore empty and unbound.
            If Not Me.oExplorerBar Is Nothing Then
                Me.oExplorerBar = Nothing
            End If

            Me.Clear()
        End Sub

        ''' <summary>
        ''' Removes item from the collection.
        ''' </summary>
        ''' <remarks>
        ''' If <paramref name="oItem" /> is not found in the collection
        ''' then ArgumentException is thrown.
        ''' </remarks>
        ''' <param name="oItem">Item to remove.</param>
        Public Overloads Sub Remove(ByRef oItem As ExplorerBarItem)
            ' Removal goes through InnerList, so OnRemoveComplete does not run and the item is
            ' disposed here instead. If an item was added twice, only its first occurrence is
            ' removed.
            If Me.InnerList.Contains(oItem) Then
                Me.InnerList.Remove(oItem)
                oItem.Dispose()
                ' oItem is ByRef, so the caller's variable is cleared too. A property result such
                ' as Item(i) is passed as a temporary and the caller sees no change.
                oItem = Nothing
            Else
                Throw New ArgumentException( _
                    ExplorerBarHost.PackedStrings.ReadString(419))
            End If
        End Sub

        ''' <summary>
        ''' Removes item with specified key from collection.
        ''' </summary>
        ''' <remarks>
        ''' If key <paramref name="Key" /> is not found in the collection
        ''' then ArgumentException is thrown.
        ''' </remarks>
        ''' <param name="Key">Key of item to remove</param>
        Public Overloads Sub Remove(ByVal Key As String)
            ' Item returns Nothing for an unknown key, and Contains does not find Nothing, so an
            ' unknown key ends in the ArgumentException of Remove.
            Remove(Item(Key))
        End Sub

        ''' <summary>
        ''' Removes item at specified index from collection.
        ''' </summary>
        ''' <remarks>
        ''' If item at <paramref name="Index" /> is not found in the collection
        ''' then IndexOutOfRangeException is thrown.
        ''' </remarks>
        ''' <param name="Index">Index of item to remove.</param>
        Public Overloads Sub RemoveAt(ByVal Index As Integer)
            ' An Index outside 0 to Count - 1 already throws ArgumentOutOfRangeException here. The
            ' IndexOutOfRangeException below is reached only when the slot holds Nothing.
            Dim oItem As ExplorerBarItem = _
                CType(Me.InnerList.Item(Index), ExplorerBarItem)

            If Not oItem Is Nothing Then
                Remove(oItem)
            Else
                Throw New IndexOutOfRangeException( _
                    ExplorerBarHost.PackedStrings.ReadString(494))
            End If
        End Sub

        ''' <summary>
        ''' Binds the collection with the <see cref = "ExplorerBar" /> 
        ''' </summary>
        ''' <param name="oExpBar">Reference to <see cref = "ExplorerBar" /></param>
        Friend Sub SetOwner(ByVal oExpBar As ExplorerBar)
            Dim oItem As ExplorerBarItem

            ' Items added later take the owner stored here, and the loop below rebinds the ones
            ' added earlier. The field is not serialized, so a deserialized collection has no
            ' owner until this runs. Passing Nothing unbinds every entry.
            Me.oExplorerBar = oExpBar


            'Binds the underlying items to the ExplorerBar.
            For Each oItem In Me.InnerList
                oItem.SetOwner(oExplorerBar)
            Next
        End Sub

        ''' <summary>
        ''' Sorts elements in the entire Collection using the specified 
        ''' <see cref = "System.Collections.IComparer" /> interface
        ''' </summary>
        ''' <remarks>
        ''' comparer allows to use customized sorting.
        ''' </remarks>
        Public Overloads Sub Sort(ByVal comparer As System.Collections.IComparer)
            ' Sorts InnerList in place without calling any hook or asking the owner to redraw.
            ' ArrayList.Sort is not stable, so entries that compare equal may change order. With
            ' comparer set to Nothing, every entry must implement IComparable.
            Me.InnerList.Sort(comparer)
        End Sub

#End Region
    End Class
End Namespace
