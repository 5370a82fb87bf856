' Serializable snapshot of a leader configuration's arrow height, type and width. AssignFrom
' copies the three values in from a live ConfigurationLeader, and CopyTo writes the same three
' values back onto an existing one. The parameterless constructor exists for deserialization.
Imports Esprit
Imports CallaNia.AnnexLibraries.Serialization
Imports System.Runtime.Serialization

Namespace Configuration
    <DataContract([Namespace]:="http://www.callania.example/xmlns")>
    Public Class ConfigurationLeaderData
        Inherits SerializableDataWrapper(Of ConfigurationLeader, ConfigurationLeaderData)

        <DataMember()> _
        Public ArrowHeight As Double
        ''' <summary>
        ''' Serialized as the Esprit enum member name, so a stored file depends on that enum's
        ''' member names staying the same.
        ''' </summary>
        <DataMember()> _
        Public ArrowType As EspritConstants.espArrowType
        <DataMember()> _
        Public ArrowWidth As Double

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(configurationLeader As ConfigurationLeader)
            Me.New()

            Me.AssignFrom(configurationLeader)
        End Sub

        Public Overrides Sub AssignFrom(configurationLeader As ConfigurationLeader)
            With configurationLeader
                ArrowHeight = .ArrowHeight
                ArrowType = .ArrowType
                ArrowWidth = .ArrowWidth
            End With
        End Sub

        Public Overrides Sub CopyTo(ByRef configurationLeader As ConfigurationLeader)
            With configurationLeader
                .ArrowHeight = ArrowHeight
                .ArrowType = ArrowType
                .ArrowWidth = ArrowWidth
            End With
        End Sub
    End Class
End Namespace
