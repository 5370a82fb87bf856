Imports System.Globalization

Namespace UtilityAnnex

    Public NotInheritable Class StringUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Formats with the given format (usually a translated resource); when that is missing or
        ''' does not fit the arguments, with the default format; when both fail, gives "".
        ''' </summary>
        Public Shared Function SafeFormat(ByVal format As String, ByVal defaultFormat As String, ByVal ParamArray args() As Object) As String
            For Each candidate As String In {format, defaultFormat}
                If candidate IsNot Nothing Then
                    Try
                        Return String.Format(CultureInfo.CurrentCulture, candidate, args)
                    Catch ex As FormatException
                    End Try
                End If
            Next
            Return String.Empty
        End Function

    End Class

End Namespace
