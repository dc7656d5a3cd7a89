Imports System.Reflection

''' <summary>
''' Drives the program's windows and controls as a user would, for the tests.
''' </summary>
Public Module Ui

    Public Function ShownWindow() As EditorInterface.MainWindow
        Dim window As New EditorInterface.MainWindow
        window.Show()
        Application.DoEvents()
        Return window
    End Function

    Public Function Find(Of T As Control)(ByVal root As Control, ByVal name As String) As T
        Return DirectCast(root.Controls.Find(name, True)(0), T)
    End Function

    Public Function EditorOf(ByVal window As Form) As EnvelopeEditor
        Return Find(Of EnvelopeEditor)(window, "EnvelopeEditor1")
    End Function

    ''' <summary>
    ''' Clicks the menu item of that name, at any depth of the window's menu.
    ''' </summary>
    Public Sub ClickMenu(ByVal window As Form, ByVal name As String)
        For Each menu As ToolStripMenuItem In window.MainMenuStrip.Items
            For Each item As ToolStripItem In menu.DropDownItems
                If item.Name = name Then item.PerformClick()
            Next
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A field of the window that the designer keeps to itself, such as a dialog.
    ''' </summary>
    Public Function FieldOf(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return DirectCast(owner.GetType.GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), T)
    End Function

    ''' <summary>
    ''' Calls a protected On... method of a control, as the window system would.
    ''' </summary>
    Public Sub Raise(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        target.GetType.GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType}, Nothing).Invoke(target, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Puts the mouse on a point of the control and presses or releases a button there.
    ''' </summary>
    Public Sub Mouse(ByVal target As Control, ByVal method As String, ByVal onControl As Point, Optional ByVal button As MouseButtons = MouseButtons.Left)
        Cursor.Position = target.PointToScreen(onControl)
        Application.DoEvents()
        Raise(target, method, New MouseEventArgs(button, 1, onControl.X, onControl.Y, 0))
    End Sub

    Public Sub Press(ByVal target As Control, ByVal key As Keys)
        Raise(target, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(key))
    End Sub

    ''' <summary>
    ''' A picture of one colour, alone in a new temporary folder: a PNG at 96 dpi (so 96 pixels are
    ''' 300 doc points), or a JPEG, which Mono writes with no resolution.
    ''' </summary>
    Public Function ImageFile(ByVal colour As Color, ByVal width As Integer, ByVal height As Integer, Optional ByVal format As Imaging.ImageFormat = Nothing) As String
        format = If(format, Imaging.ImageFormat.Png)
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim path As String = IO.Path.Combine(folder, "picture." & format.ToString.ToLower)
        Using picture As New Bitmap(width, height)
            Using g As Graphics = Graphics.FromImage(picture)
                g.Clear(colour)
            End Using
            picture.Save(path, format)
        End Using
        Return path
    End Function

End Module

''' <summary>
''' While it lives, answers every modal window that opens: it keeps the window's message and,
''' until the window goes, clicks the button that gives or names Answer, or else the window's
''' accept button, or closes it.
''' </summary>
Public Class DialogAnswer
    Implements IDisposable

    Private WithEvents Ticker As New Timer With {.Interval = 100}
    Private ReadOnly Answer As DialogResult
    Private ReadOnly Seen As New Dictionary(Of Form, Integer)
    Public ReadOnly Messages As New List(Of String)

    Public Sub New(ByVal answer As DialogResult)
        Me.Answer = answer
        Ticker.Start()
    End Sub

    Private Sub AnswerOpenDialogs() Handles Ticker.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToArray
            If Not dialog.Modal Then Continue For
            Dim message As FieldInfo = dialog.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If Not Seen.ContainsKey(dialog) Then
                Seen(dialog) = 0
                Messages.Add(If(message Is Nothing, dialog.Text, CStr(message?.GetValue(dialog))))
            End If
            ' Mono's file dialog draws thumbnails on a thread of its own for a moment after it
            ' opens, and an answer given then locks it up.
            Seen(dialog) += 1
            If Seen(dialog) < 4 Then Continue For
            Dim choice As Button = dialog.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.DialogResult = Answer OrElse b.Text = Answer.ToString)
            If choice IsNot Nothing Then
                choice.PerformClick()
            ElseIf dialog.AcceptButton IsNot Nothing Then
                dialog.AcceptButton.PerformClick()
            Else
                dialog.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub

End Class
