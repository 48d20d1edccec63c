'*******************************************************************************************
'* Stand-in for the common function key panel cntFkeyPanel: a button for each key 1 to 24
'* that is switched on, a message area and a progress bar.
'*******************************************************************************************
Namespace cntFkeyPanel

    Public Class cntFkeyPanel
        Inherits Panel

        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String = ""
        ''' <summary>
        ''' (0) is the progress bar's maximum and (1) its value.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer

        Public Event FkeyClick(ByVal intKey As Integer)

        Private ReadOnly mbtnKey(24) As Button
        Private ReadOnly mlblMsg As New Label
        Private ReadOnly mpbrBar As New ProgressBar

        Public Sub New()
            Me.Height = 120
            mlblMsg.SetBounds(8, 4, 700, 22)
            mlblMsg.ForeColor = Color.Red
            mpbrBar.SetBounds(720, 4, 270, 18)
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpbrBar)
            For intKey As Integer = 1 To 24
                mbtnKey(intKey) = New Button With {.Tag = intKey, .Visible = False}
                mbtnKey(intKey).SetBounds(8 + ((intKey - 1) Mod 12) * 82, 30 + ((intKey - 1) \ 12) * 44, 80, 42)
                AddHandler mbtnKey(intKey).Click, Sub(sender As Object, e As EventArgs) RaiseEvent FkeyClick(CInt(CType(sender, Button).Tag))
                Me.Controls.Add(mbtnKey(intKey))
            Next
            mcntFP_Init()
        End Sub

        Public Sub mcntFP_Init()
            For intKey As Integer = 0 To 24
                mcntFPintF_FUNC(intKey) = False
                mcntFPstrL_NAME(intKey) = ""
                mcntFPstrB_NAME(intKey) = ""
                mcntFPcolBColor(intKey) = SystemColors.Control
                mcntFPcolFColor(intKey) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
        End Sub

        ''' <summary>
        ''' 1 draws the buttons, 5 shows the message and 6 shows the progress bar.
        ''' </summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Select Case intMode
                Case 1
                    For intKey As Integer = 1 To 24
                        With mbtnKey(intKey)
                            .Visible = mcntFPintF_FUNC(intKey)
                            .Text = mcntFPstrL_NAME(intKey) + vbCrLf + mcntFPstrB_NAME(intKey)
                            .BackColor = mcntFPcolBColor(intKey)
                            .ForeColor = mcntFPcolFColor(intKey)
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                    mlblMsg.Refresh()
                Case 6
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 1)
                    mpbrBar.Value = Math.Max(0, Math.Min(mcntFPintPbar(1), mpbrBar.Maximum))
                    mpbrBar.Refresh()
            End Select
        End Sub

        ''' <summary>
        ''' Switches one key's button on or off.
        ''' </summary>
        Public Sub subFP_Enable(ByVal intKey As Integer, ByVal blnOn As Boolean)
            mbtnKey(intKey).Enabled = blnOn
        End Sub
    End Class

End Namespace
