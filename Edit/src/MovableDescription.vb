' Records selected state of one MovablePicture. The constructor sets every field to its matching
' no_ value and keeps the picture in oPointer. Each Store method then copies one property from
' that picture into its own field. Any field whose Store method was never called still holds its
' no_ value, so a caller can tell it apart from a recorded one.
#Region " Importazioni "

Imports System.Drawing

#End Region
Public Class MovableDescription
    Private Const no_m_Location_X As Int32 = -1
    Private Const no_m_Location_Y As Int32 = -1
    Private Const no_m_Direction As Int32 = 0
    Private Const no_m_Rotation As Int32 = 512
    Private Const no_m_ScaleX As Int32 = 0
    Private Const no_m_ScaleY As Int32 = 0
    Private Const no_Nome As String = ""
    Private Const no_m_OriginalImage = Nothing
    ''' <summary>
    ''' Undefined until StoreJointScale writes isTrue or isFalse.
    ''' </summary>
    Private Const no_m_JointScale As Int32 = Truth.isUndefined
    Private Const no_m_Z_Order As Int32 = -1
    Public Const m_Z_Order_Out_Of_Document As Int32 = -2

    Public m_Location_X As Int32
    Public m_Location_Y As Int32
    Public m_OriginalImage As Image
    Public m_Direction As Int32
    Public m_Rotation As Int32
    Public m_ScaleX As Single
    Public m_ScaleY As Single
    ''' <summary>
    ''' Holds a Truth value as an Int32: 1 or 0 after StoreJointScale, 2 before it.
    ''' </summary>
    Public m_JointScale As Int32
    Public m_Z_Order As Int32
    Public Nome As String
    ''' <summary>
    ''' Every Store method reads from this reference, so it must not be Nothing when any of them is
    ''' called.
    ''' </summary>
    Public oPointer As MovablePicture

    Public Sub New(ByRef pMovable As MovablePicture)
        Me.m_Location_X = no_m_Location_X
        Me.m_Location_Y = no_m_Location_Y
        Me.m_OriginalImage = no_m_OriginalImage
        Me.m_Direction = no_m_Direction
        Me.m_Rotation = no_m_Rotation
        Me.m_ScaleX = no_m_ScaleX
        Me.m_ScaleY = no_m_ScaleY
        Me.m_JointScale = no_m_JointScale
        Me.m_Z_Order = no_m_Z_Order
        Me.Nome = no_Nome
        Me.oPointer = pMovable
    End Sub

    Public Sub StoreImage()
        Me.m_OriginalImage = Me.oPointer.Source
    End Sub

    Public Sub StoreDirection()
        Me.m_Direction = Me.oPointer.Direction
    End Sub

    Public Sub StoreRotation()
        Me.m_Rotation = Me.oPointer.Rotation
    End Sub

    Public Sub StoreScaleX()
        Me.m_ScaleX = Me.oPointer.ScalaOrizzontale
    End Sub

    Public Sub StoreScaleY()
        Me.m_ScaleY = Me.oPointer.ScalaVerticale
    End Sub

    Public Sub StoreJointScale()
        If Me.oPointer.MantieniAspetto = True Then
            Me.m_JointScale = Truth.isTrue
        Else
            Me.m_JointScale = Truth.isFalse
        End If

    End Sub

    Public Sub StoreZOrder()
        Me.m_Z_Order = Me.oPointer.GetZOrder
    End Sub

    ''' <summary>
    ''' isUndefined is 2, outside 0 and 1, so a never-stored joint scale cannot be mistaken for
    ''' false.
    ''' </summary>
    Public Enum Truth As Integer
        isTrue = 1
        isFalse = 0
        isUndefined = 2
    End Enum

    Public Sub StoreLocation()
        Me.m_Location_X = Me.oPointer.Location.X
        Me.m_Location_Y = Me.oPointer.Location.Y
    End Sub

End Class
