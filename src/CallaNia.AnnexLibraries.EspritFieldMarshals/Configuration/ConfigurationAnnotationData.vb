' Serializable snapshot of an annotation configuration's height spacing, justification and
' rotation angle. AssignFrom copies the three values from a live ConfigurationAnnotation, and
' CopyTo writes them back onto an existing one. The parameterless constructor leaves them at their
' defaults, ready to be filled by deserialization.
Imports Esprit
Imports CallaNia.AnnexLibraries.Serialization
Imports System.Runtime.Serialization

Namespace Configuration
    <DataContract([Namespace]:="http://www.callania.example/xmlns")> _
    Public Class ConfigurationAnnotationData
        Inherits SerializableDataWrapper(Of ConfigurationAnnotation, ConfigurationAnnotationData)

        <DataMember()> _
        Public HeightSpacing As Double
        ''' <summary>
        ''' Stored as the Esprit enum type itself, so DataContractSerializer writes the member name
        ''' rather than a number.
        ''' </summary>
        <DataMember()> _
        Public Justification As EspritConstants.espFontJustification
        <DataMember()> _
        Public RotationAngle As Double

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(configurationAnnotation As ConfigurationAnnotation)
            Me.New()

            Me.AssignFrom(configurationAnnotation)
        End Sub

        ''' <summary>
        ''' Copies only these three settings; any other members of the annotation configuration are
        ''' not captured.
        ''' </summary>
        Public Overrides Sub AssignFrom(ByVal configurationAnnotation As ConfigurationAnnotation)
            With configurationAnnotation
                HeightSpacing = .HeightSpacing
                Justification = .Justification
                RotationAngle = .RotationAngle
            End With
        End Sub

        Public Overrides Sub CopyTo(ByRef configurationAnnotation As ConfigurationAnnotation)
            With configurationAnnotation
                .HeightSpacing = HeightSpacing
                .Justification = Justification
                .RotationAngle = RotationAngle
            End With
        End Sub
    End Class
End Namespace
