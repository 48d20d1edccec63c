'*******************************************************************************************
'* Stand-in for the common header panel: the title, the program's name and version, the
'* store, terminal, operator and printer (mcntHP_NAME(0) to (11)).
'*******************************************************************************************
Namespace Frmプリント範囲

    Public Class cntHeadPanel
        Inherits Panel

        Public mcntHP_NAME(11) As String

        Private ReadOnly mlblName(11) As Label

        Public Sub New()
            Me.Height = 100
            Me.BackColor = Color.FromArgb(0, 64, 128)
            For intI As Integer = 0 To 11
                mlblName(intI) = New Label With {.ForeColor = Color.White, .AutoSize = False}
                If intI = 0 Then
                    mlblName(intI).SetBounds(8, 8, 600, 36)
                    mlblName(intI).Font = New Font(Me.Font.FontFamily, 18, FontStyle.Bold)
                Else
                    mlblName(intI).SetBounds(8 + (intI - 1) * 95, 60, 95, 24)
                End If
                Me.Controls.Add(mlblName(intI))
            Next
        End Sub

        Public Sub mcntHP_Init()
            For intI As Integer = 0 To 11
                mcntHP_NAME(intI) = ""
            Next
        End Sub

        Public Sub mcntHP_Disp()
            For intI As Integer = 0 To 11
                mlblName(intI).Text = mcntHP_NAME(intI)
            Next
        End Sub
    End Class

End Namespace
