' Fits a source size into a target area, keeping its aspect ratio and centring it, and returns the
' rectangle to draw into.
Namespace BriteTra
Public Class Resizer

    Public Shared Function Resize(ByVal SourceWidth As Integer, ByVal SourceHeight As Integer, ByVal TargetWidth As Integer, ByVal TargetHeight As Integer) As Rectangle

        Dim Width As Integer
        Dim Height As Integer
        Dim Top As Integer
        Dim Left As Integer

        Dim TargetM As Double = TargetHeight / TargetWidth
        Dim BmpM As Double = SourceHeight / SourceWidth

        ' Height-to-width ratios decide which side fills. For 800 by 600 into 400 by 400, the
        ' ratios are 1 > 0.75, so the width fills, the height is 300 and Top is (400 - 300) \ 2 =
        ' 50.
        If TargetM < BmpM Then
            Width = TargetHeight / SourceHeight * SourceWidth
            Height = TargetHeight

            Left = (TargetWidth - Width) \ 2
            Top = 0

        ElseIf TargetM > BmpM Then
            Width = TargetWidth
            Height = TargetWidth / SourceWidth * SourceHeight

            Left = 0
            Top = (TargetHeight - Height) \ 2

        Else
            Width = TargetWidth
            Height = TargetHeight

            Left = 0
            Top = 0

        End If

        Return New Rectangle(Left, Top, Width, Height)
    End Function

End Class
End Namespace
