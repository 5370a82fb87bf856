Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Resources

Namespace UtilityAnnex

    Public NotInheritable Class ResourcesUtilities

        Private Sub New()
        End Sub

        ''' <summary>Writes every bitmap of the resources to the folder as &lt;name&gt;.bmp.</summary>
        Public Shared Sub SaveAllBitmaps(ByVal resourceManager As ResourceManager, ByVal folder As String)
            ' Loads the invariant-culture resource set, creating it if needed and falling back to
            ' parent cultures, so the neutral resources are read.
            Dim resources As ResourceSet = resourceManager.GetResourceSet(CultureInfo.InvariantCulture, True, True)
            For Each entry As DictionaryEntry In resources
                ' Entries that are not bitmaps are skipped.
                Dim bitmap As Bitmap = TryCast(entry.Value, Bitmap)
                If bitmap IsNot Nothing Then
                    ' The resource key becomes the file name. The folder must already exist.
                    bitmap.Save(Path.Combine(folder, CStr(entry.Key) & ".bmp"), ImageFormat.Bmp)
                End If
            Next
        End Sub

    End Class

End Namespace
