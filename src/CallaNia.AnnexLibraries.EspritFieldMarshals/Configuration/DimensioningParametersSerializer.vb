' Binds DimensioningParametersData to the XML serializer base for IConfiguration. The
' parameterless constructor installs an empty data object, and the other captures the given
' configuration's dimensioning settings.
Imports Esprit
Imports CallaNia.AnnexLibraries.Serialization
Imports System.Runtime.Serialization

Namespace Configuration
    <DataContract([Namespace]:="http://www.callania.example/xmlns")> _
    Public Class DimensioningParametersSerializer
        Inherits XmlDataWrapperSerializer(Of IConfiguration, DimensioningParametersData, DimensioningParametersSerializer)

        Public Sub New()
            MyBase.New()

            SerializableData = New DimensioningParametersData
        End Sub
        Public Sub New(ByVal configuration As Esprit.Configuration)
            MyBase.New()

            SerializableData = New DimensioningParametersData(configuration)
        End Sub

    End Class
End Namespace
