Imports System.Xml
Imports MS.VB.Utils.XMLUtilities
Imports MS.ESP.Utils.PathUtilities

''' <summary>The machine package installed in the host's data folder.</summary>
Public NotInheritable Class MachinePackageChecker

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The part number and revision of the installed machine data: the Value of the machine data
    ''' node in the host's machine data file, named after the host. Throws when the file or the
    ''' node is missing.
    ''' </summary>
    Public Shared Function GetPartNumber() As String
        Dim host As String = GetType(Esprit.Application).Namespace.ToUpperInvariant()
        Dim partNumber As String = Nothing
        Dim document As New XmlDocument()
        Dim node As XmlNode = Nothing
        document.Load(IO.Path.Combine(PathUtilities.GetDataFolder(""), host & "MachineData.xml"))
        XMLReadUtilities.GetSingleNode(document, "/" & host & "-INFO/" & host & "MachineData", node, False)
        XMLReadUtilities.GetAttribute(node, "Value", partNumber, False)
        Return partNumber
    End Function

End Class
