' Copies the height and width of an Esprit BMP file object into data-contract fields; AssignFrom
' reads them and CopyTo writes them back.
Imports CallaNia.AnnexLibraries.Serialization

Namespace FileImportExportOptions
    <System.Runtime.Serialization.DataContract(Namespace:="http://www.callania.com/xmlns")>
    Public Class BmpFileData
        Inherits SerializableDataWrapper(Of Esprit.BmpFile, BmpFileData)

        <System.Runtime.Serialization.DataMember()> Public Height As Integer
        <System.Runtime.Serialization.DataMember()> Public Width As Integer

        Public Sub New()
        End Sub
        Public Sub New(ByVal bmpFile As Esprit.BmpFile)
            Me.AssignFrom(bmpFile)
        End Sub

        Public Overrides Sub AssignFrom(ByVal bmpFile As Esprit.BmpFile)
            With bmpFile
                Me.Height = .Height
                Me.Width = .Width
            End With
        End Sub
        ''' <summary>
        ''' Overwrites both dimensions on the target; a wrapper built with the parameterless
        ''' constructor and never filled writes 0 for each.
        ''' </summary>
        Public Overrides Sub CopyTo(ByRef bmpFile As Esprit.BmpFile)
            With bmpFile
                .Height = Me.Height
                .Width = Me.Width
            End With
        End Sub
    End Class
End Namespace
