' Groups the four configuration sub-wrappers (annotation, dimension, hatch and leader) into one
' serializable object. AssignFrom builds a fresh wrapper from each matching sub-object of an
' IConfiguration, replacing any wrappers held before. CopyTo delegates to each wrapper, writing
' its settings onto the target configuration's corresponding sub-object. CopyTo dereferences all
' four fields, so they must first be set by AssignFrom or by deserialization.
Imports Esprit
Imports CallaNia.AnnexLibraries.Serialization
Imports System.Runtime.Serialization
Imports CallaNia.AnnexLibraries.EspritFieldMarshals.Configuration

Namespace Configuration
    <DataContract([Namespace]:="http://www.callania.example/xmlns")> _
    Public Class DimensioningParametersData
        Inherits SerializableDataWrapper(Of IConfiguration, DimensioningParametersData)

        <DataMember()> _
        Public ConfigurationAnnotationData As ConfigurationAnnotationData
        <DataMember()> _
        Public ConfigurationDimensionData As ConfigurationDimensionData
        <DataMember()> _
        Public ConfigurationHatchData As ConfigurationHatchData
        <DataMember()> _
        Public ConfigurationLeaderData As ConfigurationLeaderData

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Calls MyBase.New directly instead of Me.New, which is equivalent here because the
        ''' parameterless constructor does nothing else.
        ''' </summary>
        Public Sub New(configuration As Esprit.Configuration)
            MyBase.New()

            AssignFrom(configuration)
        End Sub

        Public Overrides Sub AssignFrom(ByVal configuration As IConfiguration)
            With configuration
                ConfigurationAnnotationData = New ConfigurationAnnotationData(.ConfigurationAnnotation)
                ConfigurationDimensionData = New ConfigurationDimensionData(.ConfigurationDimension)
                ConfigurationHatchData = New ConfigurationHatchData(.ConfigurationHatch)
                ConfigurationLeaderData = New ConfigurationLeaderData(.ConfigurationLeader)
            End With
        End Sub

        ''' <summary>
        ''' Writes into the target's existing sub-objects rather than replacing them.
        ''' </summary>
        Public Overrides Sub CopyTo(ByRef configuration As IConfiguration)
            With configuration
                ConfigurationAnnotationData.CopyTo(.ConfigurationAnnotation)
                ConfigurationDimensionData.CopyTo(.ConfigurationDimension)
                ConfigurationHatchData.CopyTo(.ConfigurationHatch)
                ConfigurationLeaderData.CopyTo(.ConfigurationLeader)
            End With

        End Sub

    End Class
End Namespace
