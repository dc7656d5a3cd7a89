' Builds point arrays and GraphicsPath shapes for an envelope from the measures in env_source,
' with named Boolean flags deciding which parts are included. Mask rectangles are five-point
' closed polygons taken from GetMaskPoints. GetMaskOuterPoints widens them by the mask margins,
' the Area variants shrink them by one unit, and MakeSafeMask pulls the right and bottom edges to
' the inner margins. GetInnerPartsPath gathers the mask, bottom and stamp polygons, and
' GetEnvelopeForbiddenZonesPath adds the envelope outline to them. Choosing a preset replaces the
' whole flag set with a copy of that preset.
Imports System.Drawing.Drawing2D
Partial Public Class EnvelopeVectorRender
    Inherits ComponentModel.Component
#Region "variables"
    'represents data source that is used to render shape
    Private env_source As EnvelopeVerticesConverterGeneric
    'flags represent functions
    Private env_flags As FlagCollection

    'presets combine functions to get appropriate options
    Private env_presets As FlagPresetCollection
    'name of current preset
    Private env_preset As String = ""

#End Region

#Region "interface"
    ''' <summary>
    ''' The getter returns a new array, so editing it does not touch the flags. The setter rebuilds
    ''' the dictionary and throws on a Nothing array or a repeated flag name. It leaves Preset
    ''' naming whichever preset was chosen before.
    ''' </summary>
    Public Property Flags() As Flag()
        Get
            Return env_flags.GetAsList.ToArray
        End Get
        Set(ByVal value As Flag())
            Dim tempList As New List(Of Flag)
            tempList.AddRange(value)
            env_flags = FlagCollection.MakeFromList(tempList)
        End Set
    End Property
    Public Property Preset() As String
        Get
            Return env_preset
        End Get
        Set(ByVal value As String)
            ' A name that is Nothing or unknown is ignored, and both the current flags and the
            ' current name stay as they were. The preset is cloned so that later edits through
            ' Flags do not alter the stored preset.
            If Not env_presets Is Nothing And Not value Is Nothing Then
                If env_presets.ContainsKey(value) Then
                    env_flags = CType(env_presets(value).Clone, FlagCollection)
                    env_preset = value
                End If
            End If
        End Set
    End Property
    Public Property Presets() As FlagPreset()
        Get
            ' With no preset collection, an empty array is returned instead of failing. The setter
            ' ignores Nothing and keeps the existing presets.
            If env_presets Is Nothing Then
                Dim temp As New FlagPresetCollection
                Return temp.GetAsList.ToArray
            End If
            Return env_presets.GetAsList.ToArray
        End Get
        Set(ByVal value As FlagPreset())
            If Not value Is Nothing Then
                Dim tempList As New List(Of FlagPreset)
                tempList.AddRange(value)
                env_presets = FlagPresetCollection.MakeFromList(tempList)
            End If
        End Set
    End Property

    Public ReadOnly Property EnvHeight() As Integer
        Get
            If env_source Is Nothing Then Return 0
            Return env_source.TotalHeight
        End Get
    End Property
    Public ReadOnly Property EnvWidth() As Integer
        Get
            If env_source Is Nothing Then Return 0
            Return env_source.TotalWidth
        End Get
    End Property
#End Region

#Region "methods"
    ''' <summary>
    ''' Flags and presets start empty, so every flag test below is false until Flags or Preset is
    ''' set. The source can be replaced through SetSource and must be set before any mask or path
    ''' method runs.
    ''' </summary>
    Public Sub New(ByRef p_Source As EnvelopeVerticesConverterGeneric)
        env_flags = New FlagCollection
        env_presets = New FlagPresetCollection
        SetSource(p_Source)
    End Sub
    Public Sub SetSource(ByRef p_NewSource As EnvelopeVerticesConverterGeneric)
        env_source = p_NewSource
    End Sub
    'get outer rectangle representing envelope
    Public Function GetMaskAreaPoints() As Point()
        ' Corners are ordered 0 top-left, 1 bottom-left, 2 bottom-right, 3 top-right, 4 top-left
        ' again. Each corner moves one unit inward, e.g. a mask from (10,10) to (50,40) becomes
        ' (11,11) to (49,39).
        Dim tempmask = GetMaskPoints()
        '(there are five pts in mask (last one equals the first once))
        tempmask(4) += New Point(1, 1)
        tempmask(3) += New Point(-1, 1)
        tempmask(2) += New Point(-1, -1)
        tempmask(1) += New Point(1, -1)
        tempmask(0) += New Point(1, 1)

        Return tempmask
    End Function

    Public Function GetMaskOuterPoints() As Point()
        Dim tempmask = GetMaskPoints()
        With env_source
            ' Each corner is pushed outward by the mask margins of its two sides. With left margin
            ' 5 and top margin 3, the top-left corner (10,10) becomes (5,7).
            tempmask(4) += New Point(-.MaskLeftMargin, -.MaskTopMargin)
            tempmask(3) += New Point(.MaskRightMargin, -.MaskTopMargin)
            tempmask(2) += New Point(.MaskRightMargin, .MaskBottomMargin)
            tempmask(1) += New Point(-.MaskLeftMargin, .MaskBottomMargin)
            tempmask(0) += New Point(-.MaskLeftMargin, -.MaskTopMargin)
        End With
        Return tempmask
    End Function

    'returns 5 point mask which does not allow something to go beyond rectangle defined by 
    'inner masking area
    'works only if flag safe mask is set
    Public Function MakeSafeMask(ByVal Mask As Point()) As Point()
        ' The copy leaves the caller's array unchanged. When SafeMask is absent or false, the copy
        ' comes back as is. Otherwise the right edge (corners 3 and 2) is set to TotalWidth minus
        ' RightMargin and the bottom edge (corners 2 and 1) to TotalHeight minus BottomMargin;
        ' e.g. a width of 200 with margin 10 gives x = 190.
        Dim tempmask As Point() = CType(Mask.Clone, Point())
        With env_source
            If env_flags.ContainsKey("SafeMask") AndAlso env_flags.Item("SafeMask") Then
                'right
                tempmask(3).X = .TotalWidth - .RightMargin
                tempmask(2).X = .TotalWidth - .RightMargin
                'bottom
                tempmask(2).Y = .TotalHeight - .BottomMargin
                tempmask(1).Y = .TotalHeight - .BottomMargin
            End If
        End With
        Return tempmask
    End Function

    'get outer rectangle representing envelope
    Public Function GetMaskOuterAreaPoints() As Point()
        ' Applies the same one-unit inward shrink as GetMaskAreaPoints, but to the margin-widened
        ' outer mask.
        Dim tempmask = GetMaskOuterPoints()
        '(there are five pts in mask (last one equals the first once))
        tempmask(4) += New Point(1, 1)
        tempmask(3) += New Point(-1, 1)
        tempmask(2) += New Point(-1, -1)
        tempmask(1) += New Point(1, -1)
        tempmask(0) += New Point(1, 1)

        Return tempmask
    End Function
    Public Function GetInnerPartsPath() As GraphicsPath
        Dim temppath As New GraphicsPath
        ' Winding fill makes overlapping polygons drawn in the same direction fill together,
        ' whereas Alternate would leave their overlap empty.
        temppath.FillMode = Drawing2D.FillMode.Winding
        With env_source
            ' The mask polygon is added only for an envelope with a transparent mask, after
            ' passing through MakeSafeMask.
            If .HasTransparentMask Then
                temppath.AddPolygon(MakeSafeMask(GetMaskOuterAreaPoints))
            End If
        End With

        ' A flag missing from the dictionary counts as off, the same as a flag set to false.
        If env_flags.ContainsKey("ShowBottom") AndAlso env_flags.Item("ShowBottom") Then
            temppath.AddPolygon(GetBottomAreaPoints)
        End If
        If env_flags.ContainsKey("ShowStamp") AndAlso env_flags.Item("ShowStamp") Then
            temppath.AddPolygon(GetStampAreaPoints)
        End If

        Return temppath
    End Function
    'create graphics path that represent all bounded zones on envelope (including pat front and stamp)
    Public Function GetEnvelopeForbiddenZonesPath() As GraphicsPath
        ' The envelope outline is added last, after the inner parts. FillMode is read when the
        ' path is filled, so setting it again after adding polygons keeps Winding in force.
        Dim temppath As GraphicsPath = GetInnerPartsPath()
        temppath.AddPolygon(GetEnvelopePoints)
        temppath.FillMode = Drawing2D.FillMode.Winding
        Return temppath
    End Function
#End Region

End Class
