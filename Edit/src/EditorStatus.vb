''' <summary>
''' Serializable record of the chosen preset name; GetSerializer wraps it in a DataBlock, which tags
''' an exact EditorStatus instance as EditorStatus.
''' </summary>
<Serializable()> Public Class EditorStatus

    Protected env_preset As String

    Property ChosenPreset() As String
        Get
            Return env_preset
        End Get
        Set(ByVal value As String)
            env_preset = value
        End Set
    End Property

    Public Function GetSerializer() As DataBlock

        Dim block As New DataBlock
        block.Data = Me

        Return block

    End Function


End Class
