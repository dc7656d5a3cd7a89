''' <summary>
''' Holds one payload object with a tag naming its kind, and the tag is set automatically whenever
''' Data is assigned. A footer tag marks an end point, and EndDataBlock sets that tag when it is
''' constructed.
''' </summary>
<Serializable()> Public Class DataBlock


    Private my_type As DataBlockType
    Private my_data As Object


    Sub New()

        my_type = DataBlockType.Empty
        my_data = Nothing

    End Sub

    ReadOnly Property Type() As DataBlockType
        Get

            Return my_type

        End Get
    End Property

    Property Data() As Object
        Get
            Return my_data

        End Get
        Set(ByVal value As Object)

            my_data = value

            If Not my_data Is Nothing Then

                Dim typeName As String = value.GetType.ToString

                ' The match compares full runtime type names, so only these exact types are
                ' recognised; a subclass of any of them gets the Unknown tag.
                Select Case typeName
                    Case GetType(EnvelopeCentimetric).ToString
                        my_type = DataBlockType.Envelope
                    Case GetType(MovablePicture).ToString
                        my_type = DataBlockType.MovableImage
                    Case GetType(MovableLabel).ToString
                        my_type = DataBlockType.MovableLabel
                    Case GetType(EditorStatus).ToString
                        my_type = DataBlockType.EditorStatus
                    Case Else
                        my_type = DataBlockType.Unknown
                End Select
            Else
                my_type = DataBlockType.Empty
            End If


        End Set
    End Property

    ''' <summary>
    ''' Clears the payload and sets the EndAll tag, which no assignment through Data can produce.
    ''' </summary>
    Public Sub MakeFooter()
        my_type = DataBlockType.EndAll
        my_data = Nothing
    End Sub

    Public Sub MakeEmpty()
        my_type = DataBlockType.Empty
        my_data = Nothing
    End Sub

End Class

<Serializable()> Public Class EndDataBlock
    Inherits DataBlock

    Public Sub New()
        Me.MakeFooter()
    End Sub
End Class
