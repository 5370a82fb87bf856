Imports MS.VB.Utils.FormControls
Imports Xunit

Public Class FormControlsTests

    ''' <summary>Raises the box's own KeyPress handling as typing does.</summary>
    Private Class TypingBox
        Inherits UIntegerTextBox
        ''' <summary>
        ''' OnKeyPress is protected, so this subclass calls it directly. Handled being True means
        ''' the box swallowed the key.
        ''' </summary>
        Function Type(ByVal key As Char) As Boolean
            Dim e As New KeyPressEventArgs(key)
            OnKeyPress(e)
            Return e.Handled
        End Function
    End Class

    <Fact>
    Public Sub OnlyDigitsAndBackspaceGoIn_AndValueReadsAndWritesTheNumber()
        Using box As New TypingBox()
            ' Minus, dot, a letter, space and plus are each refused.
            For Each key As Char In "-.a +"
                Assert.True(box.Type(key), "swallowed: " & key)
            Next
            Assert.False(box.Type("7"c))
            Assert.False(box.Type(CChar(vbBack)))

            box.Value = 305
            Assert.Equal("305", box.Text)
            box.Text = "42"
            Assert.Equal(42, box.Value)
            ' An empty box, or more digits than an Integer holds, reads 0.
            box.Text = ""
            Assert.Equal(0, box.Value)
            ' Eleven digits exceed Integer.MaxValue, 2147483647, so Value falls back to 0, just as
            ' it does for the empty box.
            box.Text = "99999999999"
            Assert.Equal(0, box.Value)
        End Using
    End Sub

End Class
