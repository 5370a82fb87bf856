' Turns a milling tool into a cutter object that can fill a MoriSimData tool record for
' simulation. Create reads the tool's technology type and builds the matching subclass, using
' MillUnknown for any type not listed. Construction runs _SetGeometries, which subclasses override
' to cache their dimensions from the tool's technology parameters. SetMoriTool later copies those
' cached values into the record, so it must be called on a fully constructed cutter.
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.PathUtilities

Public Class IMillCutter

#Region " ----- Methods --------------------------------------------------------------------------"


    ''' <summary>
    ''' Creates the correct Cutter
    ''' </summary>
    ''' <param name="Document"></param>
    ''' <param name="Machine"></param>
    ''' <param name="Tool"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Create(ByRef Document As Esprit.Document, ByRef Machine As IMachine, _
        ByRef Tool As EspritTechnology.Tool) As IMillCutter

        Dim Cutter As IMillCutter = Nothing
        Dim Technology As EspritTechnology.Technology

        Try
            ' The cast is needed only to read TechnologyType. A tool that does not expose the
            ' Technology interface fails here, and the error is rethrown below.
            Technology = CType(Tool, EspritTechnology.Technology)

            Select Case Technology.TechnologyType
                Case EspritConstants.espTechnologyType.espBallMillTechnology        '   264
                    Cutter = New MillBallMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espBoringBarTechnology       '   162
                    Cutter = New MillBoringBar(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espBullNoseMillTechnology       '   163
                    Cutter = New MillBullNose(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espCenterDrillTechnology       '   159
                    Cutter = New MillCenterDrill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espChamferMillTechnology       '   266
                    Cutter = New MillChamferMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espCornerRoundMillTechnology     '   267
                    Cutter = New MillCornerRoundMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espCustomTechnology          '   101
                    Cutter = New MillCustom(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espDovetailTechnology        '   268
                    Cutter = New MillDovetail(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espDrillTechnology        '   156
                    Cutter = New MillDrill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espEndMillTechnology        '   155
                    Cutter = New MillEndMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espFaceMillTechnology        '   164
                    Cutter = New MillFaceMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espReamerTechnology       '   161
                    Cutter = New MillReamer(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espSlotMillTechnology       '   393
                    Cutter = New MillSlotMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espTapTechnology       '   160
                    Cutter = New MillTap(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espTaperRadiusMillTechnology       '   265
                    Cutter = New MillTaperRadiusEndMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espThreadMillTechnology       '   269
                    Cutter = New MillThreadMill(Document, Machine, Tool)

                Case EspritConstants.espTechnologyType.espUndercutTechnology      '   501
                    Cutter = New MillUndercutMill(Document, Machine, Tool)

                ' Every type not listed above becomes MillUnknown, so Create returns a cutter,
                ' never Nothing, whenever no exception is raised.
                Case Else
                    Cutter = New MillUnknown(Document, Machine, Tool)

            End Select

        Catch ex As System.Exception
            ' A bare Throw rethrows the same exception with its stack trace, so a failing subclass
            ' constructor reaches the caller unchanged.
            Throw

        End Try

        Return Cutter

    End Function

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Document"></param>
    ''' <param name="Machine"></param>
    ''' <param name="Tool"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, _
        ByRef Tool As EspritTechnology.Tool)

        Try
            ' The overridable call dispatches to the subclass override even from this base
            ' constructor, and it runs before the subclass constructor body. That is why those
            ' bodies are empty and their fields are already filled once MyBase.New returns.
            ' Document and Machine are not used here.
            _SetGeometries(Tool)

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the geometry properties from the tool
    ''' </summary>
    ''' <param name="Tool"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub _SetGeometries(ByRef Tool As EspritTechnology.Tool)

        ' Empty in the base, so an override can call MyBase._SetGeometries first and then read its
        ' own parameters.
        Try

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the MoriTool properties for the simulation
    ''' </summary>
    ''' <param name="MoriTool"></param>
    ''' <remarks></remarks>
    Public Overridable Sub SetMoriTool(ByRef MoriTool As VB.Utils.MoriSimData.Tool)

        ' Also empty here; subclasses call it first and then set ToolName and the Geometry00 to
        ' Geometry05 slots themselves.
        Try

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

#End Region ' methods

End Class
