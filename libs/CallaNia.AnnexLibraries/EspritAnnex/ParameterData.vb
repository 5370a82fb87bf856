Imports EspritTechnology

Namespace EspritAnnex

    ''' <summary>A copy of a CL code of a technology, which can be added again.</summary>
    Public Class ParameterData
        ''' <summary>
        ''' These fields are taken once, in the constructor, and never change afterwards.
        ''' </summary>
        Private ReadOnly clCode As Integer
        Private ReadOnly type As EspritConstants.espTechnologyCodeType
        Private ReadOnly name As String
        Private ReadOnly caption As String
        Private ReadOnly hidden As Boolean
        Private ReadOnly value As Object

        ''' <summary>
        ''' Reads code, type, name, caption, hidden flag and value from the parameter at
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal parameter As Parameter)
            clCode = parameter.ClCode
            type = parameter.TechnologyCodeType
            name = parameter.Name
            caption = parameter.Caption
            hidden = parameter.Hidden
            value = parameter.Value
        End Sub

        Public Sub AddTo(ByVal technology As ITechnology)
            ' AddClCode creates the code from the stored number, type and name; the returned
            ' parameter then receives the caption, hidden flag and value. The target may be a
            ' different technology.
            With technology.AddClCode(clCode, type, name)
                .Caption = caption
                .Hidden = hidden
                .Value = value
            End With
        End Sub

    End Class

End Namespace
