''' <summary>
''' Shared colour helpers that scale or shift each RGB channel and clamp it at 255; UITheme holds
''' fixed application colours in shared, writable fields.
''' </summary>
Public Class UIFramework
    Public Shared Function Brighten(c As Color, ByVal brightness As Single) As Color
        ' Byte times Single is rounded to Integer, halves to even. Example: (200,100,50) at 1.5
        ' gives (255,150,75). The result is opaque because the input alpha is dropped.
        Dim red As Integer = c.R * brightness
        Dim green As Integer = c.G * brightness
        Dim blue As Integer = c.B * brightness
        If (red > 255) Then red = 255
        If (green > 255) Then green = 255
        If (blue > 255) Then blue = 255
        Return Color.FromArgb(red, green, blue)
    End Function

    Public Shared Function Add(c As Color, ByVal amount As Integer) As Color
        ' Only the upper limit is clamped, so a negative amount must keep every channel at 0 or
        ' above, or Color.FromArgb throws an ArgumentException.
        Dim red As Integer = c.R + amount
        Dim green As Integer = c.G + amount
        Dim blue As Integer = c.B + amount
        If (red > 255) Then red = 255
        If (green > 255) Then green = 255
        If (blue > 255) Then blue = 255
        Return Color.FromArgb(red, green, blue)
    End Function
End Class

Public Class UITheme
    Public Shared BackColor As Color = Color.FromArgb(25, 71, 138)
    Public Shared ButtonHighlight As Color = Color.FromArgb(213, 225, 242)
    Public Shared WindowColor As Color = Color.White
    Public Shared RibbonWindowColor As Color = Color.FromArgb(250, 250, 250)
    Public Shared MenuColor As Color = Color.FromArgb(63, 104, 182)
    Public Shared PlayColor As Color = Color.DarkGreen
    Public Shared StopColor As Color = Color.DarkRed
End Class
