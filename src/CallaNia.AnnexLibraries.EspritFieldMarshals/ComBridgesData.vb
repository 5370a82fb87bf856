' Wraps a ComBridges object for data-contract serialization; it declares no data members, so
' AssignFrom and CopyTo carry no values between the object and the wrapper.
Imports CallaNia.AnnexLibraries.EspritAnnex
Imports CallaNia.AnnexLibraries.Serialization
Imports EspritConstants
Imports EspritFeatures

<System.Runtime.Serialization.DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class ComBridgesData
    Inherits SerializableDataWrapper(Of ComBridges, ComBridgesData)

    Public Sub New()
    End Sub
    Public Sub New(ByVal comBridges As ComBridges)
        Me.AssignFrom(comBridges)
    End Sub

    Public Overrides Sub AssignFrom(ByVal comBridges As ComBridges)
        With comBridges
        End With
    End Sub

    Public Overrides Sub CopyTo(ByRef comBridges As ComBridges)
        With comBridges
        End With
    End Sub

    ''' <summary>
    ''' Builds a new ComBridgesClass and runs CopyTo on it; ComFeatureData.CopyTo uses this to give
    ''' each feature its own bridges object.
    ''' </summary>
    Public Function CopyToNew() As ComBridges
        Dim newBridges As ComBridges = New ComBridgesClass()
        Me.CopyTo(newBridges)
        Return newBridges
    End Function
End Class
