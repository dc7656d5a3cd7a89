''' <summary>
''' Two small wrappers, one over Single and one over Integer, implement the generic IArithmetic
''' interface so that code written against it can add, subtract, multiply and divide either kind of
''' value. Each operation reads the other operand through cast and returns a new instance, and it
''' leaves both operands unchanged.
''' </summary>
Public Class fCoordinates
    Implements IArithmetic(Of fCoordinates)


    ''' <summary>
    ''' The field is public and writable, so callers can change the wrapped number in place even
    ''' though the operations never do.
    ''' </summary>
    Public value As Single

    Public Function cast() As Single
        Return value
    End Function

    Public Sub New(ByVal source As Single)
        value = source
    End Sub

    Function Add(ByVal a As fCoordinates) As fCoordinates Implements IArithmetic(Of fCoordinates).Add
        Return New fCoordinates(value + a.cast)
    End Function

    Function Divide(ByVal a As fCoordinates) As fCoordinates Implements IArithmetic(Of fCoordinates).Divide
        ' Dividing a Single by a zero operand does not throw; the new instance holds infinity or
        ' NaN instead.
        Return New fCoordinates(value / a.cast)
    End Function

    Function Multiply(ByVal a As fCoordinates) As fCoordinates Implements IArithmetic(Of fCoordinates).Multiply
        Return New fCoordinates(value * a.cast)
    End Function

    Function Subtract(ByVal a As fCoordinates) As fCoordinates Implements IArithmetic(Of fCoordinates).Subtract
        Return New fCoordinates(value - a.cast)
    End Function
End Class


Public Class intCoordinates
    Implements IArithmetic(Of intCoordinates)


    Public value As Integer

    Public Function cast() As Integer
        Return value
    End Function

    Public Sub New(ByVal source As Integer)
        value = source
    End Sub


    Function Add(ByVal a As intCoordinates) As intCoordinates Implements IArithmetic(Of intCoordinates).Add
        Return New intCoordinates(value + a.cast)
    End Function

    Function Divide(ByVal a As intCoordinates) As intCoordinates Implements IArithmetic(Of intCoordinates).Divide
        ' The / operator produces a Double, and CInt rounds it to the nearest integer with halves
        ' going to the even one: 7 / 2 = 3.5 becomes 4, and 5 / 2 = 2.5 becomes 2. A zero divisor
        ' gives infinity or NaN, which CInt rejects with an OverflowException.
        Return New intCoordinates(CInt(value / a.cast))
    End Function

    Function Multiply(ByVal a As intCoordinates) As intCoordinates Implements IArithmetic(Of intCoordinates).Multiply
        Return New intCoordinates(value * a.cast)
    End Function

    Function Subtract(ByVal a As intCoordinates) As intCoordinates Implements IArithmetic(Of intCoordinates).Subtract
        Return New intCoordinates(value - a.cast)
    End Function
End Class
