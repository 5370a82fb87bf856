' Builds serializable and grid-browsable views over Esprit feature data. ComFeatureData and
' ComFeatureElementData copy a feature or an element into data-contract fields through AssignFrom
' and write them back through CopyTo. The nested bridges and lead points are held in their own
' data wrappers. The browsable classes wrap each element of a feature, addressed by 1-based index,
' in a row object whose properties read and write named custom properties on that element,
' creating any missing ones during construction. The shared DisplayIndices maps give an integer
' position for each row property name.
Imports CallaNia.AnnexLibraries.EspritAnnex
Imports EspritConstants
Imports System.Runtime.CompilerServices

#If Not net35 Then
''' <summary>
''' One row per feature element: exposes the element's type name, its position in the feature and
''' its Feature_OpenEdge custom boolean for editing.
''' </summary>
Public Class ComFeatureElementDataBrowsable
    Private _ElementType As String
    Private _Index As Integer
    ''' <summary>
    ''' Handle to the element's Feature_OpenEdge custom property; OpenEdge reads and writes its
    ''' Value, so no separate copy of the flag is kept here.
    ''' </summary>
    Private _OpenEdgeProperty As EspritProperties.CustomProperty

    <DisplayNameResource("ElementType")>
    Public ReadOnly Property ElementType() As String
        Get
            Return _ElementType
        End Get
    End Property
    Public ReadOnly Property Index() As Integer
        Get
            Return _Index
        End Get
    End Property
    <DisplayNameResource("OpenEdge")>
    Public Property OpenEdge() As Boolean
        Get
            ' With no backing property the getter reports False and the setter below drops the
            ' value, so OpenEdge does not throw for an element lacking the property.
            If _OpenEdgeProperty Is Nothing Then
                Return False
            Else
                Return _OpenEdgeProperty.Value
            End If
        End Get
        Set(ByVal value As Boolean)
            If _OpenEdgeProperty Is Nothing Then
            Else
                _OpenEdgeProperty.Value = value
            End If
        End Set
    End Property

    Public Sub New(ByVal index As Integer, ByVal comFeatureElement As EspritFeatures.IComFeatureElement)
        Me._Index = index
        ' Drops the first four characters of the runtime type name of the element's geometry
        ' object; if that name were 'IComArc' the result would be 'Arc'. A name shorter than four
        ' characters makes Substring throw ArgumentOutOfRangeException.
        Me._ElementType = TypeName(comFeatureElement.ElementObject).Substring(4)

        Dim customProperties As EspritProperties.CustomProperties = comFeatureElement.CustomProperties
        ' Looks the flag up first and creates it through AddCustomBoolean only when it is missing,
        ' so building a row changes the element's custom properties the first time and reuses the
        ' existing property afterwards.
        If Not CustomPropertyUtilities.HasCustomBoolean(customProperties, "Feature_OpenEdge", _OpenEdgeProperty) Then
            _OpenEdgeProperty = CustomPropertyUtilities.AddCustomBoolean(customProperties, "Feature_OpenEdge", False, False, True)
        End If
    End Sub
End Class
''' <summary>
''' Data-contract snapshot of a feature element's custom properties and marker. AssignFrom and
''' CopyTo move the same two members in opposite directions. CustomProperties is typed Object, so
''' whatever runtime type it holds must be serializable by the contract serializer.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class ComFeatureElementData
    Inherits CallaNia.AnnexLibraries.Serialization.SerializableDataWrapper(Of EspritFeatures.ComFeatureElement, ComFeatureElementData)

    <System.Runtime.Serialization.DataMember()> Public CustomProperties As Object
    <System.Runtime.Serialization.DataMember()> Public Marker As EspritFeatures.geoFeatureMarker

    Public Sub New()
    End Sub
    Public Sub New(ByVal comFeatureElement As EspritFeatures.ComFeatureElement)
        Me.AssignFrom(comFeatureElement)
    End Sub

    Public Overrides Sub AssignFrom(ByVal comFeatureElement As EspritFeatures.ComFeatureElement)
        With comFeatureElement
            Me.CustomProperties = .CustomProperties
            Me.Marker = .Marker
        End With
    End Sub
    Public Overrides Sub CopyTo(ByRef comFeatureElement As EspritFeatures.ComFeatureElement)
        With comFeatureElement
            .CustomProperties = Me.CustomProperties
            .Marker = Me.Marker
        End With
    End Sub
End Class
''' <summary>
''' Data-contract snapshot of a feature's scalar settings plus its bridges and its lead-in and
''' lead-out points, with each nested object held in its own data wrapper.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class ComFeatureData
    Inherits CallaNia.AnnexLibraries.Serialization.SerializableDataWrapperConstructibleData(Of EspritFeatures.ComFeatureClass, ComFeatureData)

    <System.Runtime.Serialization.DataMember()> Public Bridges As ComBridgesData
    <System.Runtime.Serialization.DataMember()> Public CustomProperties As Object
    <System.Runtime.Serialization.DataMember()> Public CutSide As espOffsetSide
    <System.Runtime.Serialization.DataMember()> Public FeatureType As EspritFeatures.geoFeatureType
#If Not net35 Then
    <System.Runtime.Serialization.DataMember()> Public LeadInPoint As ComPointData
    <System.Runtime.Serialization.DataMember()> Public LeadOutPoint As ComPointData
#End If
    <System.Runtime.Serialization.DataMember()> Public MaterialRemoval As espMaterialRemoval
    <System.Runtime.Serialization.DataMember()> Public Name As String
    <System.Runtime.Serialization.DataMember()> Public WorkCoordinateNumber As Integer
    <System.Runtime.Serialization.DataMember()> Public WorkPlaneNumber As Integer

    Public Sub New()
    End Sub
    Public Sub New(ByVal comFeature As EspritFeatures.ComFeatureClass)
        Me.AssignFrom(comFeature)
    End Sub

    Public Overrides Sub AssignFrom(ByVal comFeature As EspritFeatures.ComFeatureClass)
        With comFeature
            ' Nested COM objects become wrapper objects here, and CopyTo rebuilds fresh COM
            ' objects from them with CopyToNew. The three wrappers stay Nothing after the
            ' parameterless constructor until AssignFrom or deserialization fills them.
            Me.Bridges = New ComBridgesData(.Bridges)
            Me.CustomProperties = .CustomProperties
            Me.CutSide = .CutSide
            Me.FeatureType = .FeatureType
            Me.LeadInPoint = New ComPointData(.LeadInPoint)
            Me.LeadOutPoint = New ComPointData(.LeadOutPoint)
            Me.MaterialRemoval = .MaterialRemoval
            Me.Name = .Name
            Me.WorkCoordinateNumber = .WorkCoordinateNumber
            Me.WorkPlaneNumber = .WorkPlaneNumber
        End With
    End Sub
    Public Overrides Sub CopyTo(ByRef comFeature As EspritFeatures.ComFeatureClass)
        With comFeature
            ' Requires Bridges, LeadInPoint and LeadOutPoint to be set; a wrapper built with the
            ' parameterless constructor and never filled throws NullReferenceException here.
            .Bridges = Me.Bridges.CopyToNew()
            .CustomProperties = Me.CustomProperties
            .CutSide = Me.CutSide
            .FeatureType = Me.FeatureType
            ' The new point is cast to IComPoint before assignment; DirectCast throws
            ' InvalidCastException if the object does not implement that interface.
            .LeadInPoint = DirectCast(Me.LeadInPoint.CopyToNew(), EspritGeometryBase.IComPoint)
            .LeadOutPoint = DirectCast(Me.LeadOutPoint.CopyToNew(), EspritGeometryBase.IComPoint)
            .MaterialRemoval = Me.MaterialRemoval
            .Name = Me.Name
            .WorkCoordinateNumber = Me.WorkCoordinateNumber
            .WorkPlaneNumber = Me.WorkPlaneNumber
        End With
    End Sub
End Class
''' <summary>
''' Holds one ComFeatureElementDataBrowsable per element of a feature in a BindingList for data
''' binding.
''' </summary>
Public Class ComFeatureDataBrowsable
    Public ElementList As New System.ComponentModel.BindingList(Of ComFeatureElementDataBrowsable)

    ''' <summary>
    ''' Shared map from row property name to display position: Index 0, ElementType 1, OpenEdge 2.
    ''' Because it is Shared, any change to it affects every instance.
    ''' </summary>
    Public Shared DisplayIndices As New Dictionary(Of String, Integer) From {{"Index", 0}, {"ElementType", 1}, {"OpenEdge", 2}}

    Public Sub New(ByVal comFeature As EspritFeatures.IComFeature)
        ' Elements are addressed 1 to Count, and each row keeps that same number as its Index; a
        ' feature with Count 0 yields an empty list.
        For index As Integer = 1 To comFeature.Count
            ElementList.Add(New ComFeatureElementDataBrowsable(index, comFeature(index)))
        Next
    End Sub
End Class
#End If
''' <summary>
''' Row for one element of a draft-conic feature. It exposes the land offsets and taper angles at
''' start and end, plus a radius style for arc elements. Each value is read from and written to a
''' DraftConicFeature_ custom property on the element.
''' </summary>
Public Class DraftConicFeatureElementDataBrowsable
    ''' <summary>
    ''' Kept so ElementObject can return the element's geometry object; it must be set before the
    ''' constructor tests ElementObject.
    ''' </summary>
    Private _ComFeatureElement As EspritFeatures.IComFeatureElement
    Private _ElementType As String
    Private _Index As Integer
    Private _LandOffsetStartProperty As EspritProperties.CustomProperty
    Private _LandOffsetEndProperty As EspritProperties.CustomProperty
    Private _TaperAngleStartProperty As EspritProperties.CustomProperty
    Private _TaperAngleEndProperty As EspritProperties.CustomProperty
    Private _RadiusStyleProperty As EspritProperties.CustomProperty

    ''' <summary>
    ''' Hidden from property grids by Browsable(False) but still available to code, such as the arc
    ''' test in the constructor.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ElementObject As Object
        Get
            Return _ComFeatureElement.ElementObject
        End Get
    End Property
    <DisplayNameResource("ElementType")>
    Public ReadOnly Property ElementType() As String
        Get
            Return _ElementType
        End Get
    End Property
    <System.ComponentModel.ReadOnly(True)>
    Public ReadOnly Property Index() As Integer
        Get
            Return _Index
        End Get
    End Property

    <DisplayNameResource("LandOffsetStart")>
    Public Property LandOffsetStart() As Double
        Get
            ' When the backing property is absent, Return Nothing from a Double property yields
            ' 0.0, so a missing value reads as zero and the setter ignores writes; the other three
            ' offset and angle properties follow the same pattern.
            If _LandOffsetStartProperty IsNot Nothing Then
                Return _LandOffsetStartProperty.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double)
            If _LandOffsetStartProperty IsNot Nothing Then
                _LandOffsetStartProperty.Value = value
            End If
        End Set
    End Property
    <DisplayNameResource("LandOffsetEnd")>
    Public Property LandOffsetEnd() As Double
        Get
            If _LandOffsetEndProperty IsNot Nothing Then
                Return _LandOffsetEndProperty.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double)
            If _LandOffsetEndProperty IsNot Nothing Then
                _LandOffsetEndProperty.Value = value
            End If
        End Set
    End Property
    <DisplayNameResource("TaperAngleStart")>
    Public Property TaperAngleStart() As Double
        Get
            If _TaperAngleStartProperty IsNot Nothing Then
                Return _TaperAngleStartProperty.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double)
            If _TaperAngleStartProperty IsNot Nothing Then
                _TaperAngleStartProperty.Value = value
            End If
        End Set
    End Property
    <DisplayNameResource("TaperAngleEnd")>
    Public Property TaperAngleEnd() As Double
        Get
            If _TaperAngleEndProperty IsNot Nothing Then
                Return _TaperAngleEndProperty.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double)
            If _TaperAngleEndProperty IsNot Nothing Then
                _TaperAngleEndProperty.Value = value
            End If
        End Set
    End Property
    <DisplayNameResource("RadiusStyle")>
    Public Property RadiusStyle() As Integer
        Get
            ' Backed only for arc elements, so for any other element this getter returns 0 and the
            ' setter ignores the value. The backing is a double custom property exposed here as
            ' Integer.
            If _RadiusStyleProperty IsNot Nothing Then
                Return _RadiusStyleProperty.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer)
            If _RadiusStyleProperty IsNot Nothing Then
                _RadiusStyleProperty.Value = value
            End If
        End Set
    End Property

    Public Sub New(ByVal index As Integer, ByVal comFeatureElement As EspritFeatures.IComFeatureElement)
        Me._Index = index
        Me._ComFeatureElement = comFeatureElement
        Me._ElementType = TypeName(comFeatureElement.ElementObject).Substring(4)

        Dim customProperties As EspritProperties.CustomProperties = comFeatureElement.CustomProperties
        ' Each of the four offset and angle properties is looked up first and created through
        ' AddCustomDouble only when missing, so every element gains them the first time a row is
        ' built for it.
        If Not CustomPropertyUtilities.HasCustomDouble(customProperties, "DraftConicFeature_LandOffsetStart", _LandOffsetStartProperty) Then
            _LandOffsetStartProperty = CustomPropertyUtilities.AddCustomDouble(customProperties, "DraftConicFeature_LandOffsetStart", Nothing, False, True)
        End If
        If Not CustomPropertyUtilities.HasCustomDouble(customProperties, "DraftConicFeature_LandOffsetEnd", _LandOffsetEndProperty) Then
            _LandOffsetEndProperty = CustomPropertyUtilities.AddCustomDouble(customProperties, "DraftConicFeature_LandOffsetEnd", Nothing, False, True)
        End If
        If Not CustomPropertyUtilities.HasCustomDouble(customProperties, "DraftConicFeature_TaperAngleStart", _TaperAngleStartProperty) Then
            _TaperAngleStartProperty = CustomPropertyUtilities.AddCustomDouble(customProperties, "DraftConicFeature_TaperAngleStart", Nothing, False, True)
        End If
        If Not CustomPropertyUtilities.HasCustomDouble(customProperties, "DraftConicFeature_TaperAngleEnd", _TaperAngleEndProperty) Then
            _TaperAngleEndProperty = CustomPropertyUtilities.AddCustomDouble(customProperties, "DraftConicFeature_TaperAngleEnd", Nothing, False, True)
        End If

        ' Relies on _ComFeatureElement already being set, because ElementObject reads through it.
        If TypeOf (ElementObject) Is EspritGeometryBase.IComArc Then
            ' Drill Input doesn't (didn't used to?) support radius style for arcs even though Esprit supports that (even for arc center)
            If Not CustomPropertyUtilities.HasCustomDouble(customProperties, "DraftConicFeature_RadiusStyle", _RadiusStyleProperty) Then
                _RadiusStyleProperty = CustomPropertyUtilities.AddCustomDouble(customProperties, "DraftConicFeature_RadiusStyle", Nothing, False, True)
            End If
        End If
    End Sub
End Class
''' <summary>
''' Same row-list builder as ComFeatureDataBrowsable but for draft-conic rows. DisplayIndices puts
''' Index and ElementType first, then the four offset and angle columns, with RadiusStyle last at 6.
''' </summary>
Public Class DraftConicComFeatureData
    Public ElementList As New System.ComponentModel.BindingList(Of DraftConicFeatureElementDataBrowsable)

    Public Shared DisplayIndices As New Dictionary(Of String, Integer) From {{"Index", 0}, {"ElementType", 1}, {"LandOffsetStart", 2}, {"LandOffsetEnd", 3}, {"TaperAngleStart", 4}, {"TaperAngleEnd", 5}, {"RadiusStyle", 6}}

    Public Sub New(ByVal comFeature As EspritFeatures.IComFeature)
        ' Walks elements 1 to Count to match the 1-based addressing used by the feature; an empty
        ' feature gives an empty list.
        For index As Integer = 1 To comFeature.Count
            ElementList.Add(New DraftConicFeatureElementDataBrowsable(index, comFeature(index)))
        Next
    End Sub
End Class
