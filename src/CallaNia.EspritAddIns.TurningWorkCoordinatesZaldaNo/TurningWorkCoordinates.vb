Imports System.IO
Imports System.Xml

''' <summary>
''' The turning work coordinates of a lathe document, one per spindle: index 1 is the main
''' spindle, index 2 the sub spindle. Reads the document's lathe machine setup and the choices kept
''' the last time (a file beside the document), creates or updates the work coordinates, and keeps
''' the choices for the next time.
''' </summary>
Public Class TurningWorkCoordinates
    Public Document As Esprit.Document
    Public NameWC(2) As String
    Public WCN1(2) As Integer
    Public WCN2(2) As Integer
    Public SpindleCount As Integer
    Public BaxisMode As Integer
    Public SpindleOrientation(2) As Integer
    Public Zoff(2) As Double
    Public Zrev(2) As Integer
    ''' <summary>Nonzero locks the tool and Z options; the stand-in's setups give none.</summary>
    Public BackPN As Integer
    Public NZ, NT1000, MSLathe As Boolean
    ''' <summary>Whether the sub spindle's Z offset is the part stock length, and follows it.</summary>
    Public Spindle2ZOffsetFromPartStockLength As Boolean = True

    Private ReadOnly spindleNames(2) As String
    ''' <summary>The work coordinates made before, which Apply updates instead of adding new ones.</summary>
    Private ReadOnly workCoordinateKeys(2) As String

    Public Sub New(ByVal document As Esprit.Document)
        Me.Document = document
        Dim setup As Esprit.LatheMachineSetup = document.LatheMachineSetup
        SpindleCount = Math.Min(setup.Spindles.Count, 2)
        For index As Integer = 1 To SpindleCount
            spindleNames(index) = setup.Spindles(index).Name
            SpindleOrientation(index) = setup.Spindles(index).Orientation
            NameWC(index) = spindleNames(index)
            WCN1(index) = 53 + index
        Next
        ' The brand's models, by series and model in custom strings 1 and 2.
        NZ = setup.CustomSettingStr1.StartsWith("NZ")
        NT1000 = setup.CustomSettingStr1 = "NT" AndAlso setup.CustomSettingStr2 = "1000"
        MSLathe = setup.CustomSettingStr1 = "NT" OrElse setup.CustomSettingStr1 = "NTX"
        ReadFile()
        If Spindle2ZOffsetFromPartStockLength Then
            Zoff(2) = PartStockLengthOffset()
        End If
    End Sub

    Public ReadOnly Property SpindleName(ByVal index As Integer) As String
        Get
            Return spindleNames(index)
        End Get
    End Property

    ''' <summary>
    ''' The sub spindle's offset at the far end of the stock, with the sign the form gives it:
    ''' negative for main spindle orientations 0 and 1, or 0 and 3 with Z reversed.
    ''' </summary>
    Private Function PartStockLengthOffset() As Double
        Dim negative As Boolean = If(Zrev(1) = 0, SpindleOrientation(1) <= 1, SpindleOrientation(1) = 0 OrElse SpindleOrientation(1) = 3)
        Return If(negative, -1, 1) * Document.LatheMachineSetup.PartStockLength
    End Function

    ''' <summary>
    ''' Creates, or updates when it was made before, each spindle's work coordinate: its name and
    ''' numbers, and its plane on the spindle axis at the Z offset, Z pointing the way the spindle
    ''' is oriented (plus or minus), turned round when Z is reversed.
    ''' </summary>
    Public Sub CreateTurningWorkCoordinates()
        For index As Integer = 1 To SpindleCount
            Dim key As String = workCoordinateKeys(index)
            Dim workCoordinate As Esprit.WorkCoordinate = Document.WorkCoordinates.FirstOrDefault(Function(w) w.Key = key)
            If workCoordinate Is Nothing Then
                workCoordinate = Document.WorkCoordinates.Add(NameWC(index))
                workCoordinateKeys(index) = workCoordinate.Key
            End If
            Dim zSign As Integer = If((SpindleOrientation(index) Mod 2 = 0) Xor (Zrev(index) = 1), 1, -1)
            With workCoordinate
                .Name = NameWC(index)
                .NumberStandard = WCN1(index)
                .NumberAdditional = WCN2(index)
                .WorkPlane = New Esprit.ESPPLANE With {.Ux = zSign, .Vy = 1, .Wz = zSign, .Z = Zoff(index)}
            End With
        Next
    End Sub

    ''' <summary>The file beside the document that keeps the choices; none for an unsaved document.</summary>
    Private ReadOnly Property FilePath As String
        Get
            Return If(Document.FileName Is Nothing, Nothing, Path.ChangeExtension(Document.FileName, ".twc.xml"))
        End Get
    End Property

    Public Sub WriteFile()
        If FilePath Is Nothing Then Return
        Dim choices As XElement =
            <TurningWorkCoordinates BaxisMode=<%= BaxisMode %> Spindle2ZOffsetFromPartStockLength=<%= Spindle2ZOffsetFromPartStockLength %>>
                <%= From index In Enumerable.Range(1, SpindleCount)
                    Select <Spindle Index=<%= index %> Name=<%= NameWC(index) %> Standard=<%= WCN1(index) %> Additional=<%= WCN2(index) %>
                               ZOffset=<%= Zoff(index) %> ReverseZ=<%= Zrev(index) %> Key=<%= workCoordinateKeys(index) %>/> %>
            </TurningWorkCoordinates>
        choices.Save(FilePath)
    End Sub

    Private Sub ReadFile()
        If FilePath Is Nothing OrElse Not File.Exists(FilePath) Then Return
        Dim choices As XElement = XElement.Load(FilePath)
        BaxisMode = XmlConvert.ToInt32(choices.@BaxisMode)
        Spindle2ZOffsetFromPartStockLength = XmlConvert.ToBoolean(choices.@Spindle2ZOffsetFromPartStockLength)
        For Each spindle As XElement In choices.<Spindle>
            Dim index As Integer = XmlConvert.ToInt32(spindle.@Index)
            If index > SpindleCount Then Continue For
            NameWC(index) = spindle.@Name
            WCN1(index) = XmlConvert.ToInt32(spindle.@Standard)
            WCN2(index) = XmlConvert.ToInt32(spindle.@Additional)
            Zoff(index) = XmlConvert.ToDouble(spindle.@ZOffset)
            Zrev(index) = XmlConvert.ToInt32(spindle.@ReverseZ)
            workCoordinateKeys(index) = spindle.@Key
        Next
    End Sub

End Class
