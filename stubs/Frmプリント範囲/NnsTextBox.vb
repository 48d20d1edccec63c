'*******************************************************************************************
'* Stand-in for the common text box NNsTextBox: a TextBox that takes at most mintMaxByte
'* Shift_JIS bytes.
'*******************************************************************************************
Namespace NNsTextBox

    Public Class NnsTextBox
        Inherits TextBox

        Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ''' <summary>
        ''' Largest number of Shift_JIS bytes; 0 means no limit.
        ''' </summary>
        Public mintMaxByte As Integer

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            If mintMaxByte > 0 AndAlso Shift_JIS.GetByteCount(Me.Text) > mintMaxByte Then
                Dim strText As String = Me.Text
                Do While Shift_JIS.GetByteCount(strText) > mintMaxByte
                    strText = strText.Substring(0, strText.Length - 1)
                Loop
                Me.Text = strText
                Me.SelectionStart = strText.Length
                Exit Sub
            End If
            MyBase.OnTextChanged(e)
        End Sub
    End Class

End Namespace
