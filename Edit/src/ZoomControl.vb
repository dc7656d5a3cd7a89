Option Explicit On
Option Strict On
Option Infer Off
Imports System.Windows.Forms

Public Class ZoomControl
    Private zoom_Converter As MeasureConverter = MeasureConverter.Instance
    Private zoom_Values() As UInteger

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Enum.GetValues sorts by value, not by declaration order. So zoom_Values runs
        ' ascending from 10 to 200 and holds 21 entries, 25 included. Each slider position is
        ' an index into it, so positions 0 to 20 give every member.
        zoom_Values = CType(System.Enum.GetValues(GetType(ZoomEnum)), UInteger())
        Me.ResizeTrackBar.Minimum = 0
        Me.ResizeTrackBar.Maximum = zoom_Values.GetLength(0) - 1
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub ResizeTrackBar_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResizeTrackBar.Scroll
        ' The slider position picks the member. For example, position 2 gives 25 and shows
        ' Quarter, and position 15 gives 150 and shows OneAndAHalf.
        Dim current As ZoomEnum = CType(zoom_Values(ResizeTrackBar.Value), ZoomEnum)
        SizeLabel.Text = current.ToString
        zoom_Converter.ScreenZoom = current
    End Sub
End Class
