' The screen's scaling factor: its dots per inch over the 96 of an unscaled screen.
Public Class ScalingFactor

    Public Function GetScalingFactor() As Decimal
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return CDec(g.DpiX) / 96D
        End Using
    End Function

End Class
