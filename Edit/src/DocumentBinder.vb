Imports System.Runtime.Serialization

''' <summary>
''' Lets a document file make only the types the editor writes into it: the block list, the
''' envelope, pictures, text blocks, the editor's status and the values they hold. Any other type
''' stops the reading before an object of it is made.
''' </summary>
Friend Class DocumentBinder
    Inherits SerializationBinder

    Private Shared ReadOnly DocumentTypes As Type() = {GetType(List(Of DataBlock)), GetType(DataBlock), GetType(DataBlockType), _
        GetType(EnvelopeCentimetric), GetType(MovablePicture), GetType(MovableLabel), GetType(EditorStatus), GetType(DirectionEnum), _
        GetType(List(Of String)), GetType(Bitmap), GetType(Font), GetType(FontStyle), GetType(GraphicsUnit), GetType(Color), GetType(Point)}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim found As Type = Type.GetType(typeName & ", " & assemblyName)
        If Array.IndexOf(DocumentTypes, found) < 0 Then Throw New SerializationException("A document cannot hold " & typeName)
        Return found
    End Function

End Class
