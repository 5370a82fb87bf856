' Models one station of a machine head: its position, named tool attach positions, an optional
' solid model and the tools mounted on it, and moves this data between an ESPRIT document and
' these fields. The constructor reads in a fixed order: parameters and model through the subclass,
' then attach positions from a per-station Station.xml under the user folder, then the document
' tools whose head and station IDs match. Write sends the data back in the order parameters,
' Station.xml, model, tools. The station position is held in the head's tool-position frame and
' converted to and from ESPRIT world coordinates on each read and write.
Imports System.Xml
Imports Esprit = ESPRIT
Imports MS.VB.Utils.MathUtilities
Imports MS.VB.Utils.XMLUtilities

'''<summary>
''' A base class for a station of a head that contains machining tools and/or workpiece.
'''</summary>
Public MustInherit Class IStation

    ''' <summary>
    ''' Set by each subclass only after the base constructor returns, so it is still Unknown while
    ''' the read methods run.
    ''' </summary>
    Protected _Type As Types
    Protected _Head As IHead
    Protected _StationID As Integer
    Protected _Name As String
    Protected _Position As New XYZ
    ''' <summary>
    ''' Named offsets, kept in key order, that tools refer to through their ToolAttachPositionName;
    ''' saved to and loaded from Station.xml rather than the document.
    ''' </summary>
    Protected _ToolAttachPositions As New SortedList(Of String, XYZ)
    Protected _Model As IModel
    ''' <summary>
    ''' Keyed by ToolID, so two tools with the same ID cannot both be held.
    ''' </summary>
    Protected _Tools As New SortedList(Of String, ITool)
    Protected _IsExchangeable As Boolean
    Protected _Machine As IMachine

    ''' <summary>
    ''' Subclasses find their own document objects through _Head.HeadID and _StationID, which the
    ''' constructor sets before these read methods are called.
    ''' </summary>
    Protected MustOverride Sub _ReadParameters(ByRef Document As Esprit.Document)
    Protected MustOverride Sub _ReadModel(ByRef Document As Esprit.Document)
    Protected MustOverride Sub _WriteParameters(ByRef Document As Esprit.Document)
    Protected MustOverride Sub _WriteModel(ByRef Document As Esprit.Document)


    Public ReadOnly Property [Type] As Types
        Get
            Return _Type
        End Get
    End Property

    Public ReadOnly Property Head As IHead
        Get
            Return _Head
        End Get
    End Property

    Public Property StationID As Integer
        Get
            Return _StationID
        End Get
        Set(value As Integer)
            _StationID = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property Position As XYZ
        Get
            Return _Position
        End Get
        Set(value As XYZ)
            _Position = value
        End Set
    End Property

    Public ReadOnly Property ToolAttachPositions As SortedList(Of String, XYZ)
        Get
            Return _ToolAttachPositions
        End Get
    End Property

    Public Property Model As IModel
        Get
            Return _Model
        End Get
        Set(value As IModel)
            _Model = value
        End Set
    End Property

    Public ReadOnly Property Tools As SortedList(Of String, ITool)
        Get
            Return _Tools
        End Get
    End Property

    Public ReadOnly Property IsExchangeable As Boolean
        Get
            Return _IsExchangeable
        End Get
    End Property

    Public ReadOnly Property Machine As IMachine
        Get
            Return _Machine
        End Get
    End Property


    ''' <summary>
    ''' Station ID 0 always yields a BlankStation; otherwise mill documents get a MillStation and
    ''' every other machining type gets a LatheStation.
    ''' </summary>
    Public Shared Function Create(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Head As IHead, _
                                  StationID As Integer) As IStation
        Try
            If StationID = 0 Then
                Return New BlankStation(Document, Machine, Head, StationID)
            End If

            If Document.MachiningType = EspritConstants.espMachiningType.espMillMachining Then
                Return New MillStation(Document, Machine, Head, StationID)
            End If

            Return New LatheStation(Document, Machine, Head, StationID)

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The order matters: _Head, _StationID and _Machine must be set first, because each read step
    ''' below uses them to locate document objects and the Station.xml folder.
    ''' </summary>
    Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, Head As IHead, _
                   StationID As Integer)
        Try
            _Head = Head
            _StationID = StationID
            _Machine = Machine

            ' Dispatches to the subclass override, which runs before the subclass constructor
            ' body.
            _ReadParameters(Document)
            _ReadModel(Document)
            _ReadUserField()
            ' Runs last, so tools are loaded after the station parameters, the model and the
            ' attach positions.
            _ReadTools(Document, Machine)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Called by subclasses with the document station they resolved; a Nothing station leaves every
    ''' field unchanged.
    ''' </summary>
    Protected Overridable Sub _ReadParameters(ByRef Station As Esprit.Station)
        Dim toolPosition As XYZ
        Try
            If Station Is Nothing Then Return

            ' Replaces the ID passed to the constructor with the document's value.
            _StationID = Station.StationID
            _Name = Station.Name

            toolPosition = New XYZ
            With toolPosition
                .X = Station.ToolPositionX
                .Y = Station.ToolPositionY
                .Z = Station.ToolPositionZ
            End With
            ' ESPRIT stores the position in world coordinates; it is held here in the head's
            ' tool-position frame, and _WriteParameters applies the inverse transform.
            _Position = _TransformESPRITWorldCoordToToolPositionCoord(toolPosition)

            _IsExchangeable = Station.AutoToolChanger

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Compares station IDs only, so callers must pass solids that already belong to this station's
    ''' head. Solids without a station, and any exception, give False.
    ''' </summary>
    Protected Function _IsAssignedSolid(ByRef customMachineSolid As Esprit.CustomMachineSolid) As Boolean
        Dim result As Boolean = False
        Try
            Dim assignedStation As Esprit.Station = customMachineSolid.Station
            If assignedStation Is Nothing Then Return result

            If customMachineSolid.Station.StationID = _StationID Then
                result = True
            End If

        Catch ex As Exception
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Merges positions from Station.xml into the list. Entries already present but missing from
    ''' the file are kept, and a file that is missing or invalid leaves the list unchanged.
    ''' </summary>
    Protected Overridable Sub _ReadUserField()
        Dim folderPath As String
        Dim xmlDoc As XmlDocument
        Dim nodes As XmlNodeList
        Dim attachName As String
        Dim attachPosition As XYZ
        Try
            folderPath = _GetUSERFieldFolderPath()
            If Not _IsValidTemplate(folderPath) Then Return

            xmlDoc = New XmlDocument
            xmlDoc.Load(_GetTemplateXMLFilePath(folderPath))

            nodes = Nothing
            XMLReadUtilities.GetNodes(xmlDoc, "/Station/ToolAttachPositions/ToolAttachPosition", nodes, True)

            ' When two nodes share a name, the later node's coordinates are applied to the same
            ' entry.
            For Each node As XmlNode In nodes
                attachName = Nothing
                XMLReadUtilities.GetAttribute(node, "Name", attachName, True)
                ' Nodes without a usable Name are skipped, because a blank key could not be
                ' referred to by a tool.
                If String.IsNullOrWhiteSpace(attachName) Then Continue For

                If Not _ToolAttachPositions.Keys.Contains(attachName) Then
                    _ToolAttachPositions.Add(attachName, New XYZ)
                End If

                attachPosition = _ToolAttachPositions(attachName)
                With attachPosition
                    XMLReadUtilities.GetAttribute(node, "X", .X, True)
                    XMLReadUtilities.GetAttribute(node, "Y", .Y, True)
                    XMLReadUtilities.GetAttribute(node, "Z", .Z, True)
                End With
            Next node

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Selects document tools by both TurretID and StationID, so a tool at the same station number
    ''' on another head is not taken.
    ''' </summary>
    Protected Overridable Sub _ReadTools(ByRef Document As Esprit.Document, ByRef Machine As IMachine)
        Dim newTool As ITool
        Try
            For Each espritTool As EspritTechnology.Tool In Document.Tools
                If espritTool.TurretID = _Head.HeadID AndAlso espritTool.StationID = _StationID Then
                    newTool = ITool.Create(Document, Machine, espritTool)
                    If newTool Is Nothing Then Continue For

                    ' A duplicate ToolID makes SortedList.Add throw, and the exception propagates
                    ' out of the constructor.
                    _Tools.Add(newTool.ToolID, newTool)
                End If
            Next espritTool

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' The steps run in the same sequence that the constructor reads them.
    ''' </summary>
    Public Overridable Sub Write(ByRef Document As Esprit.Document)
        Try
            _WriteParameters(Document)
            _WriteUserField()
            _WriteModel(Document)
            _WriteTools(Document)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Like _ReadParameters, this does nothing for a Nothing station. The name is not written back.
    ''' </summary>
    Protected Overridable Sub _WriteParameters(ByRef Station As Esprit.Station)
        Dim worldPosition As XYZ
        Try
            If Station Is Nothing Then Return

            With Station
                worldPosition = _TransformToolPositionCoordToESPRITWorldCoord(_Position)
                .ToolPositionX = worldPosition.X
                .ToolPositionY = worldPosition.Y
                .ToolPositionZ = worldPosition.Z
                .AutoToolChanger = _IsExchangeable
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites Station.xml so that _ReadUserField can restore the attach positions. Exceptions are
    ''' caught and not rethrown, so Write continues with the model and the tools even if the save
    ''' fails.
    ''' </summary>
    Protected Overridable Sub _WriteUserField()
        Dim folderPath As String
        Dim xmlDoc As XmlDocument
        Dim stationNode, positionsNode, positionNode As XmlNode
        Dim attachPosition As XYZ
        Try
            folderPath = _GetUSERFieldFolderPath()
            MS.VB.Utils.ExplorerUtilities.FolderEx.Create(folderPath)
            ' The folder is emptied first, so Station.xml is the only file left in it after the
            ' save.
            MS.VB.Utils.ExplorerUtilities.FolderEx.DeleteElements(folderPath)

            xmlDoc = New XmlDocument
            xmlDoc.AppendChild(xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

            stationNode = xmlDoc.CreateElement("Station")
            positionsNode = xmlDoc.CreateElement("ToolAttachPositions")

            ' Positions are written in the list's key order, one ToolAttachPosition element each,
            ' as Name, X, Y and Z attributes.
            For Each attachName As String In _ToolAttachPositions.Keys
                positionNode = xmlDoc.CreateElement("ToolAttachPosition")
                XMLWriteUtilities.SetAttribute(xmlDoc, positionNode, "Name", attachName, True)

                attachPosition = _ToolAttachPositions(attachName)
                XMLWriteUtilities.SetAttribute(xmlDoc, positionNode, "X", attachPosition.X, True)
                XMLWriteUtilities.SetAttribute(xmlDoc, positionNode, "Y", attachPosition.Y, True)
                XMLWriteUtilities.SetAttribute(xmlDoc, positionNode, "Z", attachPosition.Z, True)

                positionsNode.AppendChild(positionNode)
            Next attachName

            stationNode.AppendChild(positionsNode)
            xmlDoc.AppendChild(stationNode)

            xmlDoc.Save(_GetTemplateXMLFilePath(folderPath))

        Catch ex As Exception
        End Try
    End Sub


    Protected Overridable Sub _WriteTools(ByRef Document As Esprit.Document)
        Try
            For Each stationTool As ITool In _Tools.Values
                stationTool.Write(Document)
            Next stationTool

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the model, then reads an optional companion XML with the same path and an .xml
    ''' extension (for example holder.stl gives holder.xml). If that file or its TurretToolHolder
    ''' root is missing, only the model changes.
    ''' </summary>
    Public Sub AddModel(ByRef FilePath As String)
        Dim xmlDoc As New XmlDocument
        Dim xmlPath As String
        Dim rootNode As XmlNode = Nothing
        Dim coord As New XYZ
        Try
            _Model = IModel.Create(FilePath)
            If _Model Is Nothing Then
                Throw New Exception(MS.VB.Utils.CommonResources.Messages.TXT_COMMON_FAILEDTOREADMODEL)
            End If

            xmlPath = IO.Path.ChangeExtension(FilePath, ".xml")
            If Not IO.File.Exists(xmlPath) Then Return

            xmlDoc.Load(xmlPath)

            XMLReadUtilities.GetSingleNode(xmlDoc, "/TurretToolHolder", rootNode, True)
            If rootNode Is Nothing Then Return

            ' Holder position
            With coord
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/Position/X", .X, True)
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/Position/Y", .Y, True)
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/Position/Z", .Z, True)
                ' Stored in the head's tool position frame, as _ReadParameters stores it and
                ' _WriteParameters writes it back.
                _Position = _TransformESPRITWorldCoordToToolPositionCoord(coord)
            End With

            ' Tool attach positions
            ToolAttachPositions.Clear()

            ' The same coord object is used again for the Main and Sub shifts below.
            With coord
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/ToolShift/Main/X", .X, True)
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/ToolShift/Main/Y", .Y, True)
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/ToolShift/Main/Z", .Z, True)
                ' A shift is added only when at least one component differs from zero by more than
                ' 0.000001; the ToolAttachPositions.Clear above has already removed all previous
                ' names. Stored shifts are expressed in the head's ESPRIT orientation frame, not
                ' in the tool-position frame used for _Position.
                If Not CommonMath.IsEqual(.X, 0.0, 0.000001) OrElse _
                   Not CommonMath.IsEqual(.Y, 0.0, 0.000001) OrElse _
                   Not CommonMath.IsEqual(.Z, 0.0, 0.000001) Then
                    _ToolAttachPositions.Add("Main", _TransformESPRITWorldCoordToHeadESPRITCoord(coord))
                End If
            End With

            With coord
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/ToolShift/Sub/X", .X, True)
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/ToolShift/Sub/Y", .Y, True)
                XMLReadUtilities.GetInnerText(xmlDoc, "/TurretToolHolder/ToolShift/Sub/Z", .Z, True)
                If Not CommonMath.IsEqual(.X, 0.0, 0.000001) OrElse _
                   Not CommonMath.IsEqual(.Y, 0.0, 0.000001) OrElse _
                   Not CommonMath.IsEqual(.Z, 0.0, 0.000001) Then
                    _ToolAttachPositions.Add("Sub", _TransformESPRITWorldCoordToHeadESPRITCoord(coord))
                End If
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Each of the four transforms builds a matrix from one of the head's U/V orientation pairs and
    ''' returns Nothing if the matrix cannot be built or applied.
    ''' </summary>
    Private Function _TransformESPRITWorldCoordToHeadESPRITCoord(ByRef point As XYZ) As XYZ
        Dim matrix As Matrix4x4
        Dim result As XYZ = Nothing
        Try
            matrix = Matrix4x4.CreateTransformMatrixToLocalCoord(_Head.ESPRITOrientationU, _Head.ESPRITOrientationV, Nothing)
            result = Matrix4x4.Multiply(matrix, point)
        Catch ex As Exception
        End Try
        Return result
    End Function


    Private Function _TransformHeadESPRITCoordToESPRITWorldCoord(ByRef point As XYZ) As XYZ
        Dim matrix As Matrix4x4
        Dim result As XYZ = Nothing
        Try
            matrix = Matrix4x4.CreateTransformMatrixToWorldCoord(_Head.ESPRITOrientationU, _Head.ESPRITOrientationV, Nothing)
            result = Matrix4x4.Multiply(matrix, point)
        Catch ex As Exception
        End Try
        Return result
    End Function


    ''' <summary>
    ''' The inverse of _TransformToolPositionCoordToESPRITWorldCoord, which _WriteParameters uses.
    ''' </summary>
    Private Function _TransformESPRITWorldCoordToToolPositionCoord(ByRef point As XYZ) As XYZ
        Dim matrix As Matrix4x4
        Dim result As XYZ = Nothing
        Try
            matrix = Matrix4x4.CreateTransformMatrixToLocalCoord(_Head.ToolPositionOrientationU, _Head.ToolPositionOrientationV, Nothing)
            result = Matrix4x4.Multiply(matrix, point)
        Catch ex As Exception
        End Try
        Return result
    End Function


    Private Function _TransformToolPositionCoordToESPRITWorldCoord(ByRef point As XYZ) As XYZ
        Dim matrix As Matrix4x4
        Dim result As XYZ = Nothing
        Try
            matrix = Matrix4x4.CreateTransformMatrixToWorldCoord(_Head.ToolPositionOrientationU, _Head.ToolPositionOrientationV, Nothing)
            result = Matrix4x4.Multiply(matrix, point)
        Catch ex As Exception
        End Try
        Return result
    End Function


    Public Sub DeleteModel()
        Try
            _Model = Nothing
        Catch ex As Exception
        End Try
    End Sub


    Protected Function _GetTemplateXMLFilePath(FolderPath As String) As String
        Dim result As String = Nothing
        Try
            result = IO.Path.Combine(FolderPath, "Station.xml")
        Catch ex As Exception
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Gives a folder for each head and station pair; for example head 2, station 5 gives
    ''' USER\ToolModelExchanger\Stations\2_5.
    ''' </summary>
    Protected Function _GetUSERFieldFolderPath() As String
        Dim result As String = Nothing
        Try
            result = MS.ESP.Utils.PathUtilities.PathUtilities.GetUSERFolder()
            result = IO.Path.Combine(result, "ToolModelExchanger")
            result = IO.Path.Combine(result, "Stations")
            result = IO.Path.Combine(result, _Head.HeadID.ToString() & "_" & _StationID.ToString())
        Catch ex As Exception
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Returns True only when Station.xml exists, loads as XML and has a Station root; a parse
    ''' error gives False.
    ''' </summary>
    Protected Function _IsValidTemplate(FolderPath As String) As Boolean
        Dim result As Boolean = False
        Dim xmlDoc As New XmlDocument
        Dim xmlPath As String
        Dim rootNode As XmlNode = Nothing
        Try
            xmlPath = _GetTemplateXMLFilePath(FolderPath)
            If Not IO.File.Exists(xmlPath) Then Return result

            xmlDoc.Load(xmlPath)

            XMLReadUtilities.GetSingleNode(xmlDoc, "/Station", rootNode, True)
            If rootNode Is Nothing Then Return result

            result = True
        Catch ex As Exception
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Returns a new XYZ, so callers cannot change the stored entry through it. The result is (0,
    ''' 0, 0) for a blank or unknown name.
    ''' </summary>
    Public Overridable Function GetToolAttachPosition(Name As String) As XYZ
        Dim result As New XYZ(0.0, 0.0, 0.0)
        Try
            If Not String.IsNullOrWhiteSpace(Name) AndAlso _ToolAttachPositions.ContainsKey(Name) Then
                _ToolAttachPositions(Name).CopyTo(result)
            End If
        Catch ex As Exception
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Clears the attach name of any tool that refers to a position no longer in the list, for
    ''' example after AddModel has replaced the list. Tools without a name are left as they are.
    ''' </summary>
    Public Overridable Sub UpdateToolAttachedPoints()
        Try
            For Each stationTool As ITool In Tools.Values
                If String.IsNullOrWhiteSpace(stationTool.ToolAttachPositionName) Then Continue For
                If _ToolAttachPositions.Keys.Contains(stationTool.ToolAttachPositionName) Then Continue For

                stationTool.ToolAttachPositionName = Nothing
            Next stationTool

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Only the tools are released; the model, the position and the attach positions remain.
    ''' </summary>
    Public Overridable Sub Clear()
        ' Makes the loop go on to the next tool when one tool's Clear fails, so _Tools is still
        ' emptied.
        On Error Resume Next

        For Each stationTool As ITool In _Tools.Values
            stationTool.Clear()
        Next stationTool
        _Tools.Clear()
    End Sub


    ''' <summary>
    ''' The value stored in _Type, which each subclass sets in its constructor.
    ''' </summary>
    Public Enum Types As Integer
        Unknown = 0
        MillStation = 1
        LatheStation = 2
        BlankStation = 3
    End Enum
End Class
