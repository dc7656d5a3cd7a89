Option Explicit On
Option Strict On
Option Infer Off
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The members are opposite signs, -1 and +1, not arbitrary codes. Keep them that way if code
''' multiplies an angle step by this value.
''' </summary>
Public Enum DirectionEnum
    Clockwise = -1
    Anticlockwise = +1
End Enum

''' <summary>
''' The values are explicit and skip 4 to 8. Changing one changes the number every stored or
''' compared block type carries.
''' </summary>
Public Enum DataBlockType
    Envelope = 1
    MovableImage = 2
    MovableLabel = 3
    EditorStatus = 9
    EndAll = 10
    Unknown = 99
    Empty = 100
End Enum

''' <summary>Tutti i controlli trascinabili e ridimensionabili dovranno ereditare questa interface</summary>
Public Interface IMovable
    Inherits ISerializable
    ''' <summary>
    ''' IMovable inherits ISerializable, so every implementer must also provide GetObjectData.
    ''' </summary>
    Event Changed()
    Property Nome As String
    Property Direction As DirectionEnum
    Property Rotation As Integer
    ''' <summary>
    ''' Each position and size is exposed twice: in whole points (Integer) and in fractional
    ''' centimetres (Single). The point form cannot hold a fraction.
    ''' </summary>
    Property FromTopPt As Integer
    Property FromLeftPt As Integer
    Property FromTopCm As Single
    Property FromLeftCm As Single
    Property LarghezzaPt As Integer
    Property AltezzaPt As Integer
    Property LarghezzaCm As Single
    Property AltezzaCm As Single
    ''' <summary>Disegna l'oggetto, puo' essere cancellato con invalidate o referesh.</summary>
    Sub DrawOnScreen(ByRef drawBuffer As Graphics)
    ''' <summary>
    ''' drawBuffer is passed ByRef, so an implementation may replace the caller's Graphics
    ''' reference, not just draw on it.
    ''' </summary>
    Sub DrawOnDocument(ByRef drawBuffer As Graphics)
    ''' <summary>
    ''' The F variants return floating-point vertices. The others return whole-pixel vertices.
    ''' </summary>
    Function GetMyControlShapeF() As PointF()
    Function GetMyControlShape() As Point()
    Function GetMyShapeF() As PointF()
    Function GetMyShape() As Point()

    Function GetZOrder() As Integer
    Sub BringToFront()

    Sub Process_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Sub Process_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    Sub Process_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
End Interface

''' <summary>
''' Each operation takes one operand and combines it with the implementing instance, returning a
''' T.
''' </summary>
Public Interface IArithmetic(Of T)
    Function Add(ByVal a As T) As T
    Function Subtract(ByVal a As T) As T
    Function Multiply(ByVal a As T) As T
    Function Divide(ByVal a As T) As T
End Interface

''' <summary>Those controls that use points as their unit of measure AND shows the scroll lines
''' to mesure their own blocks dimensions should implement this interface</summary>
Public Interface IMeasureConvertible
    ''' <summary>Convert a value which is the targetUnit to source dimensions</summary>
    Function TargetUnitToSourceUnitX(ByVal Points As Single) As Single
    ''' <summary>
    ''' X and Y are converted separately, so horizontal and vertical resolution may differ.
    ''' </summary>
    Function TargetUnitToSourceUnitY(ByVal Points As Single) As Single
    Function SourceUnitToTargetUnitX(ByVal SourceUnit As Single) As Single
    Function SourceUnitToTargetUnitY(ByVal SourceUnit As Single) As Single
    ''' <summary>each implementer must be aware if it's not important
    ''' that the source unit if it reacts to the zoom of the screen (the same guess for the printer device)</summary>
    ''' <remarks>this kind of evaluation must be done from the outside of the class that implements this interface
    ''' this means that the developer must be aware of these differences</remarks>
    Function ReactToScreenZoom() As Boolean
End Interface

''' <summary>
''' None of these events carries arguments, so handlers must query the sender's state
''' themselves.
''' </summary>
Public Interface IEnvelopeVerticesConvert
    Event Resize()
    Event Change()
    Event Rescale()
    Event Update()
End Interface
