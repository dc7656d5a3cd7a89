Option Explicit On

#Region " Importazioni "


#End Region
''' <summary>
''' Classe che gestisce e rimuove gli scrolling 
''' </summary>
''' <remarks>Fonte PSS ID Number: Q800461</remarks>
Public Class MouseWheelIgnoringPanel
    Inherits System.Windows.Forms.Panel
    ''' <summary>
    ''' The base is not called, so a wheel turn neither scrolls the panel nor raises MouseWheel.
    ''' </summary>
    Protected Overloads Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub
End Class
