' Models a machining tool as an ordered stack of components (holders and offsets) stacked on an
' Esprit tool, and keeps that stack in step with a per-tool user folder, exchange files, the
' simulation and the document's tool shift. Create picks the lathe or mill subclass, and the
' constructor then reads the Esprit tool parameters, loads the user folder (Tool.xml plus one
' subfolder per component), and refreshes the default-holder flag and component positions. Write
' runs the same refreshes, rewrites the user folder and pushes the computed shift onto the
' document tool. Open and Save exchange the same folder layout through a temporary folder that is
' extracted from or compressed into a file. All of these share _ToolComponents, whose order fixes
' each component's position and the tool tip.
Option Explicit On
Imports System.IO
Imports System.Xml
Imports MS.VB.Utils
Imports MS.VB.Utils.CommonResources
Imports MS.VB.Utils.XMLUtilities
Imports MS.VB.Utils.ExplorerUtilities
Imports MS.VB.Utils.MathUtilities


''' <summary>
''' Subclasses must decide the default-holder flag and the extra shift offset. Everything else here
''' works on fields copied from the Esprit tool and on the component list.
''' </summary>
Public MustInherit Class ITool
    Public Enum Types
        [Unknown]
        [MillTool]
        [LatheTool]
    End Enum
#Region "Public/Friend Variables and Properties"
    Protected _Type As Types
    Public ReadOnly Property Type As Types
        Get
            Return _Type
        End Get
    End Property
    Protected _Style As EspritConstants.espToolType
    Public ReadOnly Property Style As EspritConstants.espToolType
        Get
            Return _Style
        End Get
    End Property
    Protected _ToolID As String
    Public ReadOnly Property ToolID As String
        Get
            Return _ToolID
        End Get
    End Property
    Protected _HeadID As String
    Public ReadOnly Property HeadID As String
        Get
            Return _HeadID
        End Get
    End Property
    Protected _StationID As String
    Public ReadOnly Property StationID As String
        Get
            Return _StationID
        End Get
    End Property
    Protected _ToolNumber As Integer
    Public ReadOnly Property ToolNumber As Integer
        Get
            Return _ToolNumber
        End Get
    End Property
    Protected _ToolAttachPositionName As String
    Public Property ToolAttachPositionName As String
        Get
            Return _ToolAttachPositionName
        End Get
        Set(value As String)
            _ToolAttachPositionName = value
        End Set
    End Property
    ''' <summary>
    ''' The getter hands out the live list, so callers change it directly. Order matters:
    ''' _RefleshToolPosition chains positions in list order, and _WriteComponents names the folders
    ''' by index.
    ''' </summary>
    Protected _ToolComponents As New List(Of IToolComponent)
    Public ReadOnly Property ToolComponents As List(Of IToolComponent)
        Get
            Return _ToolComponents
        End Get
    End Property
    ''' <summary>
    ''' Holds the sum of every component's NextAttachPosition once _RefleshToolPosition has run, and
    ''' it is the input to the tool shift.
    ''' </summary>
    Protected _ToolTipPosition As New XYZ
    Public ReadOnly Property ToolTipPosition As XYZ
        Get
            Return _ToolTipPosition
        End Get
    End Property
    Protected _UseDefaultHolder As Boolean
    Public Overridable Property UseDefaultHolder As Boolean
        Get
            Return _UseDefaultHolder
        End Get
        Set(value As Boolean)
            _UseDefaultHolder = value
        End Set
    End Property
    ''' <summary>
    ''' The axis fields here and the Sim ones below start as the unit X, Y and Z axes, and this
    ''' class only ever reads them.
    ''' </summary>
    Protected _OrientationU As New XYZ(1, 0, 0)
    Public ReadOnly Property OrientationU As XYZ
        Get
            Return _OrientationU
        End Get
    End Property
    Protected _OrientationV As New XYZ(0, 1, 0)
    Public ReadOnly Property OrientationV As XYZ
        Get
            Return _OrientationV
        End Get
    End Property
    Protected _OrientationW As New XYZ(0, 0, 1)
    Public ReadOnly Property OrientationW As XYZ
        Get
            Return _OrientationW
        End Get
    End Property
    Protected _SimOrientationU As New XYZ(1, 0, 0)
    Public ReadOnly Property SimOrientationU As XYZ
        Get
            Return _SimOrientationU
        End Get
    End Property
    Protected _SimOrientationV As New XYZ(0, 1, 0)
    Public ReadOnly Property SimOrientationV As XYZ
        Get
            Return _SimOrientationV
        End Get
    End Property
    Protected _SimOrientationW As New XYZ(0, 0, 1)
    Public ReadOnly Property SimOrientationW As XYZ
        Get
            Return _SimOrientationW
        End Get
    End Property
    ''' <summary>
    ''' Used to find the station and head for this tool ID in the coordinate transforms, and the
    ''' head by number for the Bradelin codes.
    ''' </summary>
    Protected _Machine As IMachine

    Public ReadOnly Property Machine As IMachine
        Get
            Return _Machine
        End Get
    End Property
    Protected _LengthCompRegister As Integer
    Public Property LengthCompRegister As Integer
        Get
            Return _LengthCompRegister
        End Get
        Set(value As Integer)
            _LengthCompRegister = value
        End Set
    End Property
    Protected _Unit As EspritConstants.espUnitType
    Public Property Unit As EspritConstants.espUnitType
        Get
            Return _Unit
        End Get
        Set(value As EspritConstants.espUnitType)
            _Unit = value
        End Set
    End Property
    ''' <summary>
    ''' The ten custom settings are read once in _ReadParameters and have no setter, so only a
    ''' subclass can change them.
    ''' </summary>
    Protected _CustomSetting1 As Double
    Public ReadOnly Property CustomSetting1 As Double
        Get
            Return _CustomSetting1
        End Get
    End Property
    Protected _CustomSetting2 As Double
    Public ReadOnly Property CustomSetting2 As Double
        Get
            Return _CustomSetting2
        End Get
    End Property
    Protected _CustomSetting3 As Double
    Public ReadOnly Property CustomSetting3 As Double
        Get
            Return _CustomSetting3
        End Get
    End Property
    Protected _CustomSetting4 As Double
    Public ReadOnly Property CustomSetting4 As Double
        Get
            Return _CustomSetting4
        End Get
    End Property
    Protected _CustomSetting5 As Double
    Public ReadOnly Property CustomSetting5 As Double
        Get
            Return _CustomSetting5
        End Get
    End Property
    Protected _CustomSetting6 As Double
    Public ReadOnly Property CustomSetting6 As Double
        Get
            Return _CustomSetting6
        End Get
    End Property
    Protected _CustomSetting7 As Double
    Public ReadOnly Property CustomSetting7 As Double
        Get
            Return _CustomSetting7
        End Get
    End Property
    Protected _CustomSetting8 As Double
    Public ReadOnly Property CustomSetting8 As Double
        Get
            Return _CustomSetting8
        End Get
    End Property
    Protected _CustomSetting9 As Double
    Public ReadOnly Property CustomSetting9 As Double
        Get
            Return _CustomSetting9
        End Get
    End Property
    Protected _CustomSetting10 As Double
    Public ReadOnly Property CustomSetting10 As Double
        Get
            Return _CustomSetting10
        End Get
    End Property

#End Region

#Region "Public/Friend Methods"

    ''' <summary>
    ''' A style on the turning list gives a lathe tool. Every other style, bore drilling included,
    ''' gives a mill tool. Errors reach the caller unchanged.
    ''' </summary>
    Public Shared Function Create(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool) As ITool
        Dim X As ITool = Nothing
        Try
            If IsTurningTool(Tool) = True Then
                X = ILatheTool.Create(Document, Machine, Tool)
            Else
                X = IMillTool.Create(Document, Machine, Tool)
            End If
        Catch ex As Exception
            Throw
        End Try
        Return X
    End Function
    ''' <summary>
    ''' Create new tool objec, read parameters, user fields from active document, and active machine
    ''' </summary>
    ''' <param name="Document"></param>
    ''' <param name="Machine"></param>
    ''' <param name="Tool"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool)
        ' The order matters. Parameters come first because _ReadUserField needs _ToolID to find
        ' the folder. The folder load fills the components and template flags that the two refresh
        ' steps then work from.
        Try
            _Machine = Machine
            _ReadParameters(Document, Tool)
            _ReadUserField()
            _RefleshUseDefaultHolder()
            _RefleshToolPosition()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Turret and station IDs are kept as text, but the Bradelin methods parse HeadID back to a
    ''' number, so it must hold numeric text. A technology value that does not convert throws, and
    ''' that aborts construction.
    ''' </summary>
    Protected Overridable Sub _ReadParameters(ByRef Document As Esprit.Document, ByRef Tool As EspritTechnology.Tool)
        Try
            With Tool
                _Style = .ToolStyle
                _ToolID = .ToolID
                _HeadID = CStr(.TurretID)
                _StationID = CStr(.StationID)
                _ToolNumber = .ToolNumber
                _Unit = .ToolUnit

                ' Casting to Technology gives access to the parameters by name through Item.
                With CType(Tool, EspritTechnology.Technology)
                    _LengthCompRegister = CInt(.Item("LengthCompRegister").Value)

                    _CustomSetting1 = CDbl(.Item("CustomSetting1").Value)
                    _CustomSetting2 = CDbl(.Item("CustomSetting2").Value)
                    _CustomSetting3 = CDbl(.Item("CustomSetting3").Value)
                    _CustomSetting4 = CDbl(.Item("CustomSetting4").Value)
                    _CustomSetting5 = CDbl(.Item("CustomSetting5").Value)
                    _CustomSetting6 = CDbl(.Item("CustomSetting6").Value)
                    _CustomSetting7 = CDbl(.Item("CustomSetting7").Value)
                    _CustomSetting8 = CDbl(.Item("CustomSetting8").Value)
                    _CustomSetting9 = CDbl(.Item("CustomSetting9").Value)
                    _CustomSetting10 = CDbl(.Item("CustomSetting10").Value)
                End With
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' When no user folder exists for this tool ID, the tool keeps an empty component list and
    ''' default template fields.
    ''' </summary>
    Protected Overridable Sub _ReadUserField()
        Try
            'Get USER Folder for the tool
            Dim UserFolder As String = GetUSERFieldFolderPath(_ToolID)

            If Directory.Exists(UserFolder) = False Then
                Exit Sub
            End If
            ' The template is read before the components. _ReadTemplate returns quietly when
            ' Tool.xml is missing or has no Tool root, so component subfolders still load.
            _ReadTemplate(UserFolder)
            _ReadComponents(UserFolder)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Protected MustOverride Sub _RefleshUseDefaultHolder()
    ''' <summary>
    ''' Each component is placed at the running sum of the attach offsets of the components before
    ''' it, and the tip is the total. With offsets (0,0,10) and (0,0,25), the first sits at (0,0,0),
    ''' the second at (0,0,10), and the tip at (0,0,35). An empty list leaves the tip at the origin.
    ''' </summary>
    Protected Overridable Sub _RefleshToolPosition()
        Try
            Dim NextAttachPosition As New XYZ
            For Each ToolComponent As IToolComponent In _ToolComponents
                ' The values are copied into the existing Position object instead of replacing it,
                ' so any holder of that reference sees the new values.
                With ToolComponent.Position
                    .X = NextAttachPosition.X
                    .Y = NextAttachPosition.Y
                    .Z = NextAttachPosition.Z
                End With
                With NextAttachPosition
                    .X += ToolComponent.NextAttachPosition.X
                    .Y += ToolComponent.NextAttachPosition.Y
                    .Z += ToolComponent.NextAttachPosition.Z
                End With
            Next
            With _ToolTipPosition
                .X = NextAttachPosition.X
                .Y = NextAttachPosition.Y
                .Z = NextAttachPosition.Z
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The file is extracted into a fresh temp folder and must contain a valid Tool.xml, or it is
    ''' rejected. The template is applied only when the tool has no components yet. A tool that
    ''' already has components keeps its attach name and holder flag, and the file's components are
    ''' appended after its own. Positions are not refreshed here; Write does that.
    ''' </summary>
    Public Sub Open(ByVal FilePath As String)
        Try
            Dim TempFolderPath As String = _GetUniqueTempFolderPath()
            CabFile.Extract(FilePath, TempFolderPath)
            If _IsValidTemplate(TempFolderPath) = False Then
                Throw New Exception(Messages.TXT_COMMON_INVALIDFILEISSELECTED)
            End If
            If _ToolComponents.Any = False Then
                _ReadTemplate(TempFolderPath)
            End If
            _ReadComponents(TempFolderPath)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The attribute values overwrite _ToolAttachPositionName and _UseDefaultHolder directly. The
    ''' fields keep their old values only when the template is invalid and the method returns early.
    ''' </summary>
    Protected Overridable Sub _ReadTemplate(ByRef FolderPath As String)
        Dim XMLDoc As New XmlDocument
        Dim TemplateXMLFilePath As String
        Dim TemplateNode As XmlNode = Nothing

        Try
            If _IsValidTemplate(FolderPath) = False Then
                Exit Sub
            End If
            TemplateXMLFilePath = _GetTemplateXMLFilePath(FolderPath)
            XMLDoc.Load(TemplateXMLFilePath)
            XMLReadUtilities.GetSingleNode(XMLDoc, "/Tool", TemplateNode, True)
            XMLReadUtilities.GetAttribute(TemplateNode, "ToolAttachPositionName", _ToolAttachPositionName, True)
            XMLReadUtilities.GetAttribute(TemplateNode, "UseDefaultHolder", _UseDefaultHolder, True)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each subfolder becomes one component, and folders for which no component can be created
    ''' are skipped. Any exception ends the load and is passed on.
    ''' </summary>
    Protected Overridable Sub _ReadComponents(ByRef FolderPath As String)
        Try
            If Directory.Exists(FolderPath) = False Then
                Exit Sub
            End If

            Dim ToolComponentElements As New List(Of IElement)
            Dim ToolFolderEx As New FolderEx(FolderPath)
            ToolFolderEx.GetSubFolders(ToolComponentElements)

            ' Each element returned is cast to FolderEx to get its path.
            For Each ToolComponentElement As FolderEx In ToolComponentElements
                Dim ToolComponentFolderPath As String = ToolComponentElement.FullName
                Dim ToolComponent As IToolComponent = IToolComponent.Create(_Machine, Me, ToolComponentFolderPath)
                If ToolComponent Is Nothing Then
                    Continue For
                End If
                ' Components are appended and never replace the existing ones, so loading the same
                ' folder twice duplicates them.
                _ToolComponents.Add(ToolComponent)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The refreshes come first so that the saved folder and the tool shift reflect the current
    ''' list. _SetToolShift reads _ToolTipPosition, which is only current after
    ''' _RefleshToolPosition.
    ''' </summary>
    Public Overridable Sub Write(ByRef Document As Esprit.Document)
        Try
            _RefleshUseDefaultHolder()
            _RefleshToolPosition()
            _WriteUserField()
            _SetToolShift(Document)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Protected Overridable Sub _WriteUserField()
        Try
            'Get USER Folder for the tool
            Dim UserFolder As String = GetUSERFieldFolderPath(_ToolID)
            ' The folder is created if missing and then emptied. Without the emptying, component
            ' folders from an earlier, longer list would remain and be reloaded by
            ' _ReadComponents.
            FolderEx.Create(UserFolder)
            FolderEx.DeleteElements(UserFolder)
            _WriteTemplate(UserFolder)
            _WriteComponents(UserFolder)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Writes the same layout that Open reads (Tool.xml plus numbered component folders) into a new
    ''' temp folder, then compresses it into FilePath. It uses the fields as they stand, without the
    ''' refreshes that Write runs.
    ''' </summary>
    Public Sub Save(ByVal FilePath As String)
        Try
            Dim TempFolderPath As String = _GetUniqueTempFolderPath()
            _WriteTemplate(TempFolderPath)
            _WriteComponents(TempFolderPath)
            FolderEx.Compress(TempFolderPath, FilePath)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Creates a UTF-8 document whose root Tool element carries the two template attributes. It
    ''' must match what _ReadTemplate and _IsValidTemplate look for.
    ''' </summary>
    Protected Overridable Sub _WriteTemplate(ByVal FolderPath As String)
        Dim TemplateXMLFilePath As String
        Dim XMLDoc As New XmlDocument
        Dim TemplateNode As XmlNode

        Try
            XMLDoc.AppendChild(XMLDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
            TemplateNode = XMLDoc.CreateElement("Tool")
            XMLWriteUtilities.SetAttribute(XMLDoc, TemplateNode, "ToolAttachPositionName", _ToolAttachPositionName, True)
            XMLWriteUtilities.SetAttribute(XMLDoc, TemplateNode, "UseDefaultHolder", _UseDefaultHolder, True)
            XMLDoc.AppendChild(TemplateNode)
            TemplateXMLFilePath = _GetTemplateXMLFilePath(FolderPath)
            XMLDoc.Save(TemplateXMLFilePath)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Protected Overridable Sub _WriteComponents(ByVal FolderPath As String)
        Try
            ' Index starts at -1 so the first component goes to folder "0", the next to "1", and
            ' so on, following the list order.
            Dim Index As Integer = -1
            For Each ToolComponent As IToolComponent In _ToolComponents
                Index += 1
                Dim ToolComponentFolderPath As String = Path.Combine(FolderPath, Index.ToString)
                FolderEx.Create(ToolComponentFolderPath)
                ToolComponent.Write(ToolComponentFolderPath)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Moves the tip position from the tool base into station coordinates, using the named attach
    ''' position as the frame origin. It then maps the result through the head's Esprit orientation
    ''' into world coordinates and adds the subclass offset. It is skipped only when there is no
    ''' attach name and no component at all.
    ''' </summary>
    Private Sub _SetToolShift(ByRef Document As Esprit.Document)
        Try
            If String.IsNullOrWhiteSpace(_ToolAttachPositionName) = True AndAlso _ToolComponents.Any = False Then
                Exit Sub
            End If
            Dim ToolShift As XYZ = Nothing
            _ToolTipPosition.CopyTo(ToolShift)
            ToolShift = _TransformToolBaseToStationBase(ToolShift)
            ToolShift = _TransformHeadESPRITCoordinateToESPRITWorldCoord(ToolShift)

            Dim ToolOffset As XYZ = _GetToolShiftOffset()

            ' When the document holds no tool with this ID, nothing is written, because
            ' _GetTechTool swallows lookup errors and returns Nothing.
            Dim TechTool As EspritTechnology.Tool = _GetTechTool(Document, _ToolID)
            If TechTool Is Nothing Then
                Exit Sub
            End If

            With TechTool
                .ToolShiftX = ToolShift.X + ToolOffset.X
                .ToolShiftY = ToolShift.Y + ToolOffset.Y
                .ToolShiftZ = ToolShift.Z + ToolOffset.Z
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub
    'This method is virtual because Tool Shift calculation may be different with the knowledge of Lathe tool behavior.
    Protected MustOverride Function _GetToolShiftOffset() As XYZ
    ''' <summary>
    ''' A failed lookup or cast leaves Tech as Nothing instead of throwing.
    ''' </summary>
    Protected Function _GetTechTool(ByRef Document As Esprit.Document, ToolID As String) As EspritTechnology.Tool
        Dim Tech As EspritTechnology.Tool = Nothing
        Try
            Tech = CType(Document.Tools.Item(ToolID), EspritTechnology.Tool)
        Catch ex As Exception

        End Try
        Return Tech
    End Function
    ''' <summary>
    ''' Runs only when at least one component is a ToolHolder. Without the default holder, every
    ''' holder already on the simulation tool is disabled, hidden and removed before each component
    ''' adds its own parts.
    ''' </summary>
    Public Overridable Sub SetSimuTool(ByRef FullSimu As EspritSimulation.FullSimu)
        Try
            If HasToolHolder() = False Then
                Exit Sub
            End If

            Dim SimuTool As EspritSimulation.ISimuTool = _GetSimuTool(FullSimu, _ToolID)
            If SimuTool Is Nothing Then
                Exit Sub
            End If

            If _UseDefaultHolder = False Then
                Dim ToolHolders As EspritSimulation.ISimuToolHolders = SimuTool.ToolHolders
                ' The holder collection is indexed from 1. Walking down from Count means removing
                ' item i never shifts the indices still to be visited.
                For i As Integer = ToolHolders.Count To 1 Step -1
                    With ToolHolders.Item(i)
                        If .Enabled = True Then
                            .Enabled = False
                        End If
                        If .Visible = True Then
                            .Visible = False
                        End If
                    End With
                    ToolHolders.Remove(i)
                Next
            End If

            For Each ToolComponent As IToolComponent In _ToolComponents
                ToolComponent.SetSimuToolComponent(SimuTool)
            Next

            'To re-sort of branch order
            SimuTool.Select(False)
            SimuTool.Select(True)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first simulation tool whose Key equals the tool ID. An error while enumerating,
    ''' or no match, gives Nothing.
    ''' </summary>
    Private Function _GetSimuTool(ByRef FullSimu As EspritSimulation.FullSimu, ToolID As String) As EspritSimulation.ISimuTool
        Try
            For Each SimuTool As EspritSimulation.ISimuTool In FullSimu.Tools
                If SimuTool.Key <> ToolID Then
                    Continue For
                End If
                Return SimuTool
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The frame origin stays at (0,0,0) unless the attach name is set and the station found for
    ''' this tool ID lists it. The axes are always unit X and Y. Any error returns Nothing.
    ''' </summary>
    Protected Function _TransformToolBaseToStationBase(ByRef xyz As XYZ) As XYZ
        Try
            Dim ToolAttachPosition As New XYZ(0, 0, 0)
            Dim ResultXYZ As XYZ = Nothing
            Dim Station As IStation = _Machine.GetStation(_ToolID)
            If String.IsNullOrWhiteSpace(_ToolAttachPositionName) = False AndAlso Station.ToolAttachPositions.ContainsKey(_ToolAttachPositionName) Then
                Station.ToolAttachPositions(_ToolAttachPositionName).CopyTo(ToolAttachPosition)
            End If

            Dim TransformMatrix As Matrix4x4 = Matrix4x4.CreateTransformMatrixToWorldCoord(New XYZ(1, 0, 0), New XYZ(0, 1, 0), ToolAttachPosition)

            ResultXYZ = Matrix4x4.Multiply(TransformMatrix, xyz)

            Return ResultXYZ
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The frame axes are the head's Esprit U and V, and no origin is passed. The function returns
    ''' Nothing on any error.
    ''' </summary>
    Protected Function _TransformHeadESPRITCoordinateToESPRITWorldCoord(ByRef xyz As XYZ) As XYZ
        Try
            Dim ResultXYZ As XYZ = Nothing
            Dim Head As IHead = _Machine.GetHead(_ToolID)
            Dim TransformMatrix As Matrix4x4 = Matrix4x4.CreateTransformMatrixToWorldCoord(Head.ESPRITOrientationU, Head.ESPRITOrientationV, Nothing)
            ResultXYZ = Matrix4x4.Multiply(TransformMatrix, xyz)
            Return ResultXYZ
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses the same head axes as the function above but builds the local-coordinate matrix,
    ''' mapping the other way.
    ''' </summary>
    Protected Function _TransformESPRITWorldCoordToHeadESPRITCoord(ByRef xyz As XYZ) As XYZ
        Try
            Dim ResultXYZ As XYZ = Nothing
            Dim Head As IHead = _Machine.GetHead(_ToolID)
            Dim TransformMatrix As Matrix4x4 = Matrix4x4.CreateTransformMatrixToLocalCoord(Head.ESPRITOrientationU, Head.ESPRITOrientationV, Nothing)
            ResultXYZ = Matrix4x4.Multiply(TransformMatrix, xyz)
            Return ResultXYZ
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A list error is swallowed and counts as no holder.
    ''' </summary>
    Public Overridable Function HasToolHolder() As Boolean
        Try
            For Each ToolComponent As IToolComponent In _ToolComponents
                If ToolComponent.Type = IToolComponent.Types.ToolHolder Then
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' The new holder is appended at the end, so its position is the sum of all earlier offsets.
    ''' The default-holder flag is refreshed because it may depend on the holders present. Positions
    ''' are refreshed on the next Write.
    ''' </summary>
    Public Overridable Sub AddToolHolder(FilePath As String)
        Try
            _ToolComponents.Add(New ToolHolder(_Machine, Me, FilePath))
            _RefleshUseDefaultHolder()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Appended at the end. Unlike the holder methods, it does not refresh the default-holder flag.
    ''' </summary>
    Public Overridable Sub AddToolOffset()
        Try
            _ToolComponents.Add(New ToolOffset(_Machine, Me))
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Index counts positions in the list after the removal. An Index greater than the remaining
    ''' count throws. A component that was not in the list is still inserted.
    ''' </summary>
    Public Overridable Sub ChangeOrder(ByRef ToolComponent As IToolComponent, Index As Integer)
        Try
            _ToolComponents.Remove(ToolComponent)
            _ToolComponents.Insert(Index, ToolComponent)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Removing a component that is not in the list does nothing, but the flag is still refreshed.
    ''' </summary>
    Public Overridable Sub Delete(ByRef ToolComponent As IToolComponent)
        Try
            _ToolComponents.Remove(ToolComponent)
            _RefleshUseDefaultHolder()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' On Error Resume Next lets a failing component Clear not stop the others, and the list is
    ''' emptied in every case.
    ''' </summary>
    Public Overridable Sub Clear()
        On Error Resume Next
        For Each ToolComponent As IToolComponent In _ToolComponents
            ToolComponent.Clear()
        Next
        _ToolComponents.Clear()
    End Sub
    Public Overridable Sub SetBradelinTools(ByRef BradelinToolData As BradelinSimData.ToolData)
        Try
            ' HeadID is parsed as an integer and used as the key into the machine's heads.
            Dim Tools As List(Of Integer) = _Machine.Heads.Item(CInt(_HeadID)).GetTCodes(Me)
            For Each ToolCode As Integer In Tools
                ' Codes outside 1 to 9999 are skipped.
                If 0 < ToolCode AndAlso ToolCode <= 9999 Then
                    Dim Tool As New BradelinSimData.Tool(ToolCode)
                    _SetBradelinTool(Tool)

                    ' The key joins the zero-based head from _SetBradelinTool and the T-code. With
                    ' HeadID "2" and a TCode of 105, the key is "1-105". A key that is already
                    ' present keeps the first tool added.
                    If BradelinToolData.Tools.ContainsKey(Tool.Head & "-" & Tool.ToolID) = True Then
                        Continue For
                    End If

                    BradelinToolData.Tools.Add(Tool.Head & "-" & Tool.ToolID, Tool)
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Fills one Bradelin tool from this tool. ToolID takes the T-code, and the Esprit tool ID
    ''' becomes the comment. The H-code comes from the head found by number.
    ''' </summary>
    Protected Overridable Sub _SetBradelinTool(ByRef BradelinTool As BradelinSimData.Tool)
        Try
            With BradelinTool
                .ToolID = .TCode
                .Comment = _ToolID
                ' Head numbers are shifted to start at zero: HeadID "2" gives 1. Converting
                ' through CDbl first also accepts text such as "2.0".
                .Head = CInt(CDbl(_HeadID) - 1)
                .Color = BradelinSimData.Tool.Colors.Auto
                .ColorReference = CInt("65535")
                .HCode = _Machine.Heads.Item(CInt(_HeadID)).GetHCode(Me)
                ' Only millimetre tools count as metric. Every other unit is sent as imperial.
                If _Unit = EspritConstants.espUnitType.esMillimeter Then
                    .Unit = BradelinSimData.Tool.Units.Metric
                Else
                    .Unit = BradelinSimData.Tool.Units.Imperial
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The result comes from the head found for this tool ID. Errors are rethrown, so the initial
    ''' value is returned only if the head call succeeds without changing it.
    ''' </summary>
    Protected Overridable Function _GetBradelinMountDirection() As BradelinSimData.Tool.MountDirections
        Dim Direction As BradelinSimData.Tool.MountDirections = BradelinSimData.Tool.MountDirections.T1_STATION_FRONT
        Try
            Dim Head As IHead = _Machine.GetHead(_ToolID)
            Direction = Head.GetBradelinMountDirection(Me)
        Catch ex As Exception
            Throw
        End Try
        Return Direction
    End Function

#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' The style alone decides the result. A missing tool makes the style read throw, and that
    ''' error is rethrown.
    ''' </summary>
    Public Shared Function IsTurningTool(ByRef Tool As EspritTechnology.Tool) As Boolean
        Dim X As Boolean = False
        Try
            With Tool
                Select Case .ToolStyle
                    Case EspritConstants.espToolType.esThreadingTool, _
                     EspritConstants.espToolType.esGroovingTool, _
                     EspritConstants.espToolType.esBoreTurningTool, _
                     EspritConstants.espToolType.esFormingTool, _
                     EspritConstants.espToolType.esDrillingTool, _
                     EspritConstants.espToolType.esTurningTool, _
                     EspritConstants.espToolType.esThreadMillingTool, _
                     EspritConstants.espToolType.esSideTurningTool, _
                     EspritConstants.espToolType.esCutOffTool
                        X = True
                    Case EspritConstants.espToolType.esBoreDrillingTool
                        X = False
                    Case Else
                        X = False
                End Select
            End With
        Catch ex As Exception
            Throw
        End Try
        Return X
    End Function
    ''' <summary>
    ''' Returns Nothing only if the path cannot be combined.
    ''' </summary>
    Protected Function _GetTemplateXMLFilePath(ByVal FolderPath As String) As String
        Dim X As String = Nothing
        Try
            X = Path.Combine(FolderPath, "Tool.xml")
        Catch ex As Exception

        End Try
        Return X
    End Function
    ''' <summary>
    ''' True only when Tool.xml exists, loads as XML and has a Tool root element. Exit Try and any
    ''' swallowed load error both leave the result False.
    ''' </summary>
    Protected Function _IsValidTemplate(ByVal FolderPath As String) As Boolean
        Dim X As Boolean = False
        Dim XMLDoc As New XmlDocument
        Dim TemplateXMLFilePath As String
        Dim TemplateNode As XmlNode = Nothing

        Try
            TemplateXMLFilePath = _GetTemplateXMLFilePath(FolderPath)

            If File.Exists(TemplateXMLFilePath) = False Then
                Exit Try
            End If
            XMLDoc.Load(TemplateXMLFilePath)
            XMLReadUtilities.GetSingleNode(XMLDoc, "/Tool", TemplateNode, True)
            If TemplateNode Is Nothing Then
                Exit Try
            End If
            X = True

        Catch ex As Exception

        End Try
        Return X
    End Function
    ''' <summary>
    ''' Builds USER folder\ToolModelExchanger\Tools\&lt;tool ID&gt;, with characters that PathEx
    ''' treats as invalid replaced by "_". Two IDs that differ only in such characters share one
    ''' folder. The method returns Nothing if any step fails.
    ''' </summary>
    Public Shared Function GetUSERFieldFolderPath(ByVal ToolID As String) As String
        Dim X As String = Nothing
        Try
            'Get USER Folder for the tool
            X = PathUtilities.PathUtilities.GetUSERFolder
            X = Path.Combine(X, "ToolModelExchanger")
            X = Path.Combine(X, "Tools")
            X = Path.Combine(X, PathEx.ReplaceInvalidPathChars(ToolID, "_"))
        Catch ex As Exception

        End Try
        Return X
    End Function
    ''' <summary>
    ''' Each call makes a new GUID-named folder under the system temp path, so separate Open and
    ''' Save calls never mix contents. The method returns Nothing if creation fails.
    ''' </summary>
    Protected Function _GetUniqueTempFolderPath() As String
        Dim X As String = Nothing
        Try
            X = Path.GetTempPath
            X = Path.Combine(X, "ToolModelExchanger")
            X = Path.Combine(X, Guid.NewGuid.ToString)
            FolderEx.Create(X)
        Catch ex As Exception

        End Try
        Return X
    End Function

#End Region

End Class
