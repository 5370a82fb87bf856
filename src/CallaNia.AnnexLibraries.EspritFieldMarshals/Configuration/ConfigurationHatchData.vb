' Serializable snapshot of a hatch configuration's angle and step. AssignFrom reads both values
' from an IConfigurationHatch, and CopyTo writes them back onto an existing one. The constructor
' accepts the concrete ConfigurationHatch and passes it to the interface-typed AssignFrom.
Imports Esprit
Imports CallaNia.AnnexLibraries.Serialization
Imports System.Runtime.Serialization

Namespace Configuration
    <DataContract([Namespace]:="http://www.callania.example/xmlns")> _
    Public Class ConfigurationHatchData
        Inherits SerializableDataWrapper(Of IConfigurationHatch, ConfigurationHatchData)

        <DataMember()> _
        Public Angle As Double
        ''' <summary>
        ''' Step is a VB keyword, so the field is named StepValue but still serialized under the
        ''' name "Step".
        ''' </summary>
        <DataMember(Name:="Step")> _
        Public StepValue As Double

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(configurationHatch As ConfigurationHatch)
            Me.New()

            Me.AssignFrom(configurationHatch)
        End Sub

        Public Overrides Sub AssignFrom(ByVal configurationHatch As IConfigurationHatch)
            With configurationHatch
                Angle = .Angle
                StepValue = .Step
            End With
        End Sub

        Public Overrides Sub CopyTo(ByRef configurationHatch As IConfigurationHatch)
            With configurationHatch
                .Angle = Angle
                .Step = StepValue
            End With
        End Sub
    End Class
End Namespace
