''' <summary>
''' A list box that mirrors the movables of an attached envelope editor. Binding an editor fetches
''' its Movables collection, and that collection's events rebuild the list, keep the selection in
''' step and push the selected object into an optional property grid. Clicking an entry works the
''' other way: it chooses the matching movable and asks for a redraw. List positions double as
''' indexes into Movables.List, so the list has to be rebuilt whenever that order changes.
''' </summary>
Public Class DocumentExplorer
    Inherits ListBox

    Private WithEvents MyMovables As Movables
    Dim MyProperties As PropertyGrid = Nothing
    Private WithEvents MyEnvelopeEditor As EnvelopeEditor = Nothing

    Public Property AssociatedPropertyGrid() As PropertyGrid
        Get
            Return MyProperties
        End Get
        Set(ByVal value As PropertyGrid)
            MyProperties = value
        End Set
    End Property

    Public Property AssociatedEnvelopeEditor() As EnvelopeEditor
        Get
            Return MyEnvelopeEditor
        End Get
        Set(ByVal value As EnvelopeEditor)
            MyEnvelopeEditor = value
            ' Setting the editor binds it at once; the Rebind handler repeats the binding whenever
            ' the editor itself raises that event.
            BindToEnvelopeEditor()
        End Set
    End Property

    Private Sub BindToEnvelopeEditor() Handles MyEnvelopeEditor.Rebind

        If Not MyEnvelopeEditor Is Nothing Then
            MyMovables = MyEnvelopeEditor.GetMovables
            ReorderChildren()
        End If
    End Sub


    Public Sub AddMovableToList(ByRef movable As Object) Handles MyMovables.OnAdd
        ReorderChildren()
    End Sub


    Public Sub Movable_Selected() Handles MyMovables.OnSelect, MyMovables.OnReselect

        Dim j As Integer = MyMovables.GetPosition
        ' A negative position leaves the list selection untouched, but the grid is still updated
        ' below.
        If j > -1 Then
            Me.SetSelected(j, True)
        End If
        If Not MyProperties Is Nothing Then
            MyProperties.SelectedObject = MyMovables.GetSelection
        End If

    End Sub

    Public Sub Movable_Activated(ByRef movable As Object) Handles MyMovables.OnActivate

        If Not MyProperties Is Nothing Then
            MyProperties.SelectedObject = movable
        End If
    End Sub

    Public Sub ClearChildren() Handles MyMovables.OnClear

        Me.Items.Clear()

    End Sub

    Public Sub ReorderChildren() Handles MyMovables.OnChangeOrder, MyMovables.OnRemove

        Me.Items.Clear()
        Dim movable As IMovable
        ' The list is rebuilt from scratch in collection order, so item i shows the name of the
        ' i-th movable, which is what the click handler relies on.
        For Each movable In MyMovables.List
            movable.BringToFront()
            Me.Items.Add(movable.Nome)
        Next
    End Sub

    Public Sub SelectChild() Handles Me.MouseClick
        ' Ignores clicks before any binding, on an empty collection, or on blank space with no
        ' selected item.
        If Not MyMovables Is Nothing AndAlso MyMovables.List.Count <> 0 AndAlso Me.SelectedIndex > -1 Then
            MyMovables.Choose(MyMovables.List.Item(Me.SelectedIndex))
            MyMovables.RaiseRedraw()
        End If
    End Sub

    Public Sub UpdateProperties() Handles MyMovables.OnSelectedObjectUpdate

        If Not MyProperties Is Nothing Then
            MyProperties.SelectedObject = MyMovables.GetSelection
            ' Mono's grid keeps showing the old values when handed the same object again.
            MyProperties.Refresh()
        End If

    End Sub
End Class
