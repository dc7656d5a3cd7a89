''' <summary>
''' Stores named Boolean flags, and named presets of flags, as dictionaries keyed by name, with Flag
''' and FlagPreset as plain name/value objects for the list and array form. GetAsList and
''' MakeFromList convert between the two forms, and the Add overloads accept the object form
''' directly. Any repeated name raises the dictionary's duplicate-key error. Both collections are
''' Serializable and keep the protected constructor that Dictionary's deserialization calls.
''' </summary>
<Serializable()> Public Class FlagCollection
    Inherits Dictionary(Of String, Boolean)
    Implements ICloneable
    ''' <summary>
    ''' Booleans are copied by value, so the clone is fully independent of this collection.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim temp As New FlagCollection
        For Each pair As KeyValuePair(Of String, Boolean) In Me
            temp.Add(pair.Key, pair.Value)
        Next
        Return temp
    End Function
#Region "add functions"
    ''' <summary>
    ''' Overloads keeps the base Add(key, value) available. The flag's name becomes the key and its
    ''' state is copied, so renaming the Flag later does not change this entry.
    ''' </summary>
    Public Overloads Sub Add(ByVal newFlag As Flag)
        MyBase.Add(newFlag.Name, newFlag.State)
    End Sub
#End Region
    Public Function GetAsList() As List(Of Flag)
        Dim temp As New List(Of Flag)
        For Each pair As KeyValuePair(Of String, Boolean) In Me
            temp.Add(New Flag(pair.Key, pair.Value))
        Next
        Return temp
    End Function
    ''' <summary>
    ''' ByRef is not used to change the list. A Nothing list, or a name that appears twice, throws.
    ''' </summary>
    Public Shared Function MakeFromList(ByRef Flags As List(Of Flag)) As FlagCollection
        Dim temp As New FlagCollection
        For Each p As Flag In Flags
            temp.Add(p.Name, p.State)
        Next
        Return temp
    End Function
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Dictionary's deserialization calls this constructor; without it a serialized collection
    ''' cannot be read back.
    ''' </summary>
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

<Serializable()> Public Class FlagPresetCollection
    Inherits Dictionary(Of String, FlagCollection)
    Public Overloads Sub Add(ByVal newFlagPreset As FlagPreset)
        ' The preset's FlagCollection is stored by reference, not copied, so later edits through
        ' the FlagPreset also show up in this collection.
        MyBase.Add(newFlagPreset.PresetName, newFlagPreset.PresetState)
    End Sub
    Public Function GetAsList() As List(Of FlagPreset)
        Dim temp As New List(Of FlagPreset)
        For Each pair As KeyValuePair(Of String, FlagCollection) In Me
            ' Each FlagPreset wraps the same FlagCollection instance that is held here.
            temp.Add(New FlagPreset(pair.Key, pair.Value))
        Next
        Return temp
    End Function
    Public Shared Function MakeFromList(ByRef FlagPresets As List(Of FlagPreset)) As FlagPresetCollection
        Dim temp As New FlagPresetCollection
        For Each p As FlagPreset In FlagPresets
            temp.Add(p.PresetName, p.PresetState)
        Next
        Return temp
    End Function
    Public Sub New()
    End Sub
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
<Serializable()> Public Class FlagPreset
    Private my_name As String
    Private my_flags As FlagCollection
    Public Property PresetName() As String
        Get
            Return my_name
        End Get
        Set(ByVal value As String)
            my_name = value
        End Set
    End Property
    Public Property PresetFlags() As Flag()
        Get
            ' Returns a new array on each call, so changing its Flag objects does not change the
            ' preset; the array must be assigned back to apply edits. The setter throws on
            ' repeated names.
            Return my_flags.GetAsList().ToArray
        End Get
        Set(ByVal value As Flag())
            Dim tempList As New List(Of Flag)
            tempList.AddRange(value)
            my_flags = FlagCollection.MakeFromList(tempList)
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public Property PresetState() As FlagCollection
        Get
            Return my_flags
        End Get
        Set(ByVal value As FlagCollection)
            my_flags = value
        End Set
    End Property
    ''' <summary>
    ''' The given collection is kept by reference.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal state As FlagCollection)
        my_name = name
        my_flags = state
    End Sub
    Public Sub New()
        my_name = "no name"
        my_flags = New FlagCollection
    End Sub
End Class
<Serializable()> Public Class Flag
    Private my_name As String
    Private my_state As Boolean
    Public Property Name() As String
        Get
            Return my_name
        End Get
        Set(ByVal value As String)
            my_name = value
        End Set
    End Property
    Public Property State() As Boolean
        Get
            Return my_state
        End Get
        Set(ByVal value As Boolean)
            my_state = value
        End Set
    End Property
    Public Sub New(ByVal name As String, ByVal state As Boolean)
        my_name = name
        my_state = state
    End Sub
    Public Sub New()
        my_name = "no name"
        my_state = False
    End Sub
End Class
