' Copies the import options of an Esprit ACIS file object into data-contract fields and writes
' them back. AssignFrom reads seven settings from the live object and CopyTo assigns the same
' seven back, so only these members survive a save and reload.
Imports CallaNia.AnnexLibraries.Serialization

Namespace FileImportExportOptions
    <System.Runtime.Serialization.DataContract(Namespace:="http://www.callania.com/xmlns")>
    Public Class AcisFileData
        Inherits SerializableDataWrapper(Of Esprit.AcisFile, AcisFileData)

        <System.Runtime.Serialization.DataMember()> Public ImportLabel As Boolean
        <System.Runtime.Serialization.DataMember()> Public LabelName As String
        <System.Runtime.Serialization.DataMember()> Public LoadHiddenObjects As Boolean
        <System.Runtime.Serialization.DataMember()> Public Solid As Boolean
        <System.Runtime.Serialization.DataMember()> Public Surfaces As Boolean
        <System.Runtime.Serialization.DataMember()> Public TrimTolerance As Double
        <System.Runtime.Serialization.DataMember()> Public Wireframe As Boolean

        Public Sub New()
        End Sub
        ''' <summary>
        ''' The parameterless constructor leaves False, Nothing and 0.0 defaults; this one fills
        ''' every field from the given object through AssignFrom.
        ''' </summary>
        Public Sub New(ByVal acisFile As Esprit.AcisFile)
            Me.AssignFrom(acisFile)
        End Sub

        Public Overrides Sub AssignFrom(ByVal acisFile As Esprit.AcisFile)
            With acisFile
                Me.ImportLabel = .ImportLabel
                Me.LabelName = .LabelName
                Me.LoadHiddenObjects = .LoadHiddenObjects
                Me.Solid = .Solid
                Me.Surfaces = .Surfaces
                Me.TrimTolerance = .TrimTolerance
                Me.Wireframe = .Wireframe
            End With
        End Sub
        ''' <summary>
        ''' Writes each field onto the passed object; the ByRef parameter itself is never
        ''' reassigned, so the caller's reference still points at the same object.
        ''' </summary>
        Public Overrides Sub CopyTo(ByRef acisFile As Esprit.AcisFile)
            With acisFile
                .ImportLabel = Me.ImportLabel
                .LabelName = Me.LabelName
                .LoadHiddenObjects = Me.LoadHiddenObjects
                .Solid = Me.Solid
                .Surfaces = Me.Surfaces
                .TrimTolerance = Me.TrimTolerance
                .Wireframe = Me.Wireframe
            End With
        End Sub
    End Class
End Namespace
