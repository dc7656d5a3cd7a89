''' <summary>
''' Manager of the pictures and text blocks laid on the envelope. List holds them in stacking
''' order: index 0 is at the back, the last one in front.
''' </summary>
Public Class Movables

    ''' <summary>
    ''' Holds the elements in stacking order, from back to front, which the editor's painting and
    ''' hit testing both rely on.
    ''' </summary>
    Private m_List As New List(Of IMovable)
    ''' <summary>
    ''' Either Nothing or the element last passed to Choose; removing an element does not clear it.
    ''' </summary>
    Private m_Selection As IMovable = Nothing

    Public Event OnAdd(ByRef movable As Object)
    Public Event OnRemove()
    Public Event OnClear()
    Public Event OnSelect()
    Public Event OnReselect()
    Public Event OnActivate(ByRef movable As Object)
    Public Event OnChangeOrder()
    Public Event OnChange(ByRef movable As IMovable)
    Public Event OnSelectedObjectUpdate()
    Public Event DoRedraw()
    Public Event OnMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point)
    Public Event OnMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point)
    Public Event OnMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point)
    Public Event OnMouseClick(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point)

    Public ReadOnly Property List() As List(Of IMovable)
        Get
            Return m_List
        End Get
    End Property

    Public Sub Add(ByVal movable As IMovable)
        m_List.Add(movable)
        RaiseEvent OnAdd(movable)
    End Sub

    ''' <summary>
    ''' Only takes the element out of the list; deselecting and disposing are the caller's.
    ''' </summary>
    Public Sub Remove(ByVal movable As IMovable)
        m_List.Remove(movable)
        RaiseEvent OnRemove()
    End Sub

    Public Sub Choose(ByVal movable As IMovable)
        ' Choosing the element that is already selected raises OnReselect instead of OnSelect.
        ' Choosing Nothing clears the selection.
        If Object.ReferenceEquals(movable, m_Selection) Then
            RaiseEvent OnReselect()
        Else
            m_Selection = movable
            RaiseEvent OnSelect()
        End If
        If movable IsNot Nothing Then RaiseEvent OnActivate(movable)
    End Sub

    Public Function GetSelection() As IMovable
        Return m_Selection
    End Function

    Public Function GetPosition() As Integer
        ' Returns -1 when nothing is selected or the selection is no longer in the list.
        Return m_List.IndexOf(m_Selection)
    End Function

#Region "Stacking order"
    Private Sub MoveTo(ByVal movable As IMovable, ByVal index As Integer)
        ' The index is clamped after removal. For example, with [A, B, C], MoveUp(C) asks for 3,
        ' the list shrinks to 2, so C goes back to the end; MoveDown(A) asks for -1, which becomes
        ' 0. An element not in the list is not inserted, yet OnChangeOrder is still raised.
        If m_List.Remove(movable) Then m_List.Insert(Math.Max(0, Math.Min(index, m_List.Count)), movable)
        RaiseEvent OnChangeOrder()
    End Sub

    Public Sub MoveUp(ByVal movable As IMovable)
        MoveTo(movable, m_List.IndexOf(movable) + 1)
    End Sub

    Public Sub MoveDown(ByVal movable As IMovable)
        MoveTo(movable, m_List.IndexOf(movable) - 1)
    End Sub

    Public Sub BringToFront(ByVal movable As IMovable)
        ' Count is read before the removal, and the clamp in MoveTo turns it into the last index.
        MoveTo(movable, m_List.Count)
    End Sub

    Public Sub SendToBack(ByVal movable As IMovable)
        MoveTo(movable, 0)
    End Sub
#End Region

    Public Sub ObjectChanged(ByVal movable As IMovable)
        RaiseEvent OnChange(movable)
    End Sub

    Public Sub PropertiesChanged(ByVal movable As IMovable)
        RaiseEvent OnSelectedObjectUpdate()
    End Sub

    Public Sub RaiseRedraw()
        RaiseEvent DoRedraw()
    End Sub

    Public Sub RaiseMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point)
        RaiseEvent OnMouseDown(sender, e, onScreen)
    End Sub

    Public Sub RaiseMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point)
        RaiseEvent OnMouseUp(sender, e, onScreen)
    End Sub

    Public Sub RaiseMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal onScreen As Point)
        RaiseEvent OnMouseMove(sender, e, onScreen)
    End Sub

    ''' <summary>
    ''' Each element goes through its own Dispose, which frees its images and takes it off the
    ''' editor.
    ''' </summary>
    Public Sub DisposeChildren()
        ' Iterates over a snapshot so the loop survives any change each Dispose makes to m_List.
        ' The list is cleared and the selection dropped afterwards either way.
        For Each movable As IMovable In m_List.ToArray()
            Dim disposable As IDisposable = TryCast(movable, IDisposable)
            If disposable IsNot Nothing Then disposable.Dispose()
        Next
        m_List.Clear()
        m_Selection = Nothing
        RaiseEvent OnClear()
    End Sub

End Class
