Imports Esprit
Imports CallaNia.AnnexLibraries.Serialization
Imports System.Runtime.Serialization

Namespace Configuration
    ''' <summary>
    ''' Snapshot of every dimension setting. A new setting needs a DataMember field plus a line in
    ''' both AssignFrom and CopyTo, or it will not round-trip.
    ''' </summary>
    <DataContract([Namespace]:="http://www.callania.example/xmlns")> _
    Public Class ConfigurationDimensionData
        Inherits SerializableDataWrapper(Of IConfigurationDimension, ConfigurationDimensionData)

        ''' <summary>
        ''' Each public field has DataMember, so DataContractSerializer includes it. By default the
        ''' field name becomes the member name in the contract, so renaming a field changes the
        ''' serialized element name and stops older data from filling it.
        ''' </summary>
        <DataMember()> _
        Public AllowMajorAngle As Boolean
        <DataMember()> _
        Public AngleTrailingDigits As Int32
        ''' <summary>
        ''' Enum fields use the Esprit constant types directly and keep whatever value the live
        ''' object reported, with no range check of their own.
        ''' </summary>
        <DataMember()> _
        Public AngleUnit As EspritConstants.espAngleUnitType
        <DataMember()> _
        Public ArcCenterLine As Boolean
        <DataMember()> _
        Public ArcType As EspritConstants.espDimensionRoundType
        <DataMember()> _
        Public ArrowHeight As Double
        <DataMember()> _
        Public ArrowType As EspritConstants.espArrowType
        <DataMember()> _
        Public ArrowWidth As Double
        <DataMember()> _
        Public AutoCenter As Boolean
        <DataMember()> _
        Public AutoDimensionSide As EspritConstants.espDimensionAutoPlacementType
        <DataMember()> _
        Public CircleCenterLine As Boolean
        <DataMember()> _
        Public CircleType As EspritConstants.espDimensionRoundType
        ''' <summary>
        ''' Distances and sizes are copied as raw Double values with no unit conversion here, so
        ''' their meaning depends on the unit settings stored beside them.
        ''' </summary>
        <DataMember()> _
        Public DatumDistance As Double
        <DataMember()> _
        Public DatumType As EspritConstants.espDimensionDatumType
        <DataMember()> _
        Public DrawingScale As Double
        <DataMember()> _
        Public LeaderDistance As Double
        ''' <summary>
        ''' Stored and copied as is, separate from the decimal places in DisplayOptions.
        ''' </summary>
        <DataMember()> _
        Public LengthTrailingDigits As Int32
        <DataMember()> _
        Public LengthUnit As EspritConstants.espUnitType
        ''' <summary>
        ''' Prefix and Suffix are the only reference-typed fields. They stay Nothing on an instance
        ''' made with the parameterless constructor until AssignFrom runs.
        ''' </summary>
        <DataMember()> _
        Public Prefix As String
        <DataMember()> _
        Public Suffix As String
        ''' <summary>
        ''' ToleranceMinus and TolerancePlus are stored independently, and nothing here checks their
        ''' signs or their relation to ToleranceType.
        ''' </summary>
        <DataMember()> _
        Public ToleranceMinus As Double
        <DataMember()> _
        Public TolerancePlus As Double
        <DataMember()> _
        Public ToleranceTextProportion As Double
        <DataMember()> _
        Public ToleranceType As EspritConstants.espDimensionToleranceType
        <DataMember()> _
        Public WitnessDistance As Double
        <DataMember()> _
        Public WitnessExtentDistance As Double

        ''' <summary>
        ''' Leaves every field at its type default (False, 0, enum 0, Nothing). CopyTo on such an
        ''' instance writes those defaults to the live object as is.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Takes the coclass, which is then passed on where AssignFrom expects
        ''' IConfigurationDimension.
        ''' </summary>
        Public Sub New(configurationDimension As ConfigurationDimension)
            ' Chains to the parameterless constructor so the base class is set up before any field
            ' is filled.
            Me.New()

            Me.AssignFrom(configurationDimension)
        End Sub

        ''' <summary>
        ''' Reads each setting once from the live object, so the result does not follow later
        ''' changes there.
        ''' </summary>
        Public Overrides Sub AssignFrom(ByVal configurationDimension As IConfigurationDimension)
            ' With evaluates the argument once. If it is Nothing, the first member read throws
            ' NullReferenceException before any field changes.
            With configurationDimension
                AllowMajorAngle = .AllowMajorAngle
                AngleTrailingDigits = .AngleTrailingDigits
                AngleUnit = .AngleUnit
                ArcCenterLine = .ArcCenterLine
                ArcType = .ArcType
                ArrowHeight = .ArrowHeight
                ArrowType = .ArrowType
                ArrowWidth = .ArrowWidth
                AutoCenter = .AutoCenter
                AutoDimensionSide = .AutoDimensionSide
                CircleCenterLine = .CircleCenterLine
                CircleType = .CircleType
                DatumDistance = .DatumDistance
                DatumType = .DatumType
                DrawingScale = .DrawingScale
                LeaderDistance = .LeaderDistance
                LengthTrailingDigits = .LengthTrailingDigits
                LengthUnit = .LengthUnit

                ' Reads follow the field declaration order, the same order CopyTo writes in, so
                ' the two lists can be checked against each other line by line when a setting is
                ' added.
                Prefix = .Prefix
                Suffix = .Suffix
                ToleranceMinus = .ToleranceMinus
                TolerancePlus = .TolerancePlus
                ToleranceTextProportion = .ToleranceTextProportion
                ToleranceType = .ToleranceType
                WitnessDistance = .WitnessDistance
                WitnessExtentDistance = .WitnessExtentDistance
            End With
        End Sub

        ''' <summary>
        ''' Writes go to the live configuration one at a time. If a setter throws, the fields
        ''' written before it stay changed.
        ''' </summary>
        Public Overrides Sub CopyTo(ByRef configurationDimension As IConfigurationDimension)
            ' The parameter is ByRef but never reassigned, so the caller's variable still points
            ' to the same object afterwards. Only that object's properties change.
            With configurationDimension
                .AllowMajorAngle = AllowMajorAngle
                .AngleTrailingDigits = AngleTrailingDigits
                .AngleUnit = AngleUnit
                .ArcCenterLine = ArcCenterLine
                .ArcType = ArcType
                .ArrowHeight = ArrowHeight
                .ArrowType = ArrowType
                .ArrowWidth = ArrowWidth
                .AutoCenter = AutoCenter
                .AutoDimensionSide = AutoDimensionSide
                .CircleCenterLine = CircleCenterLine
                .CircleType = CircleType
                .DatumDistance = DatumDistance
                .DatumType = DatumType
                ' DrawingScale is written in the middle of the sequence like any other setting.
                ' Nothing here orders it before or after the distances that follow.
                .DrawingScale = DrawingScale
                .LeaderDistance = LeaderDistance
                .LengthTrailingDigits = LengthTrailingDigits
                .LengthUnit = LengthUnit
                ' The stored strings are passed as they are, including Nothing when the instance
                ' was never filled from a live object.
                .Prefix = Prefix
                .Suffix = Suffix
                .ToleranceMinus = ToleranceMinus
                .TolerancePlus = TolerancePlus
                .ToleranceTextProportion = ToleranceTextProportion
                .ToleranceType = ToleranceType
                .WitnessDistance = WitnessDistance
                ' When CopyTo follows AssignFrom on the same object with no change in between,
                ' each property is set back to the value it was read as.
                .WitnessExtentDistance = WitnessExtentDistance
            End With
        End Sub
    End Class
End Namespace
