' Converts colors between the WPF and System.Drawing color types, and between RGB and
' hue/saturation/value with hue in degrees and the other two as fractions from 0 to 1. The
' RGB-to-HSV path always goes through System.Drawing so it can use GetHue. The HSV-to-RGB path
' builds a WPF color first and converts from there. SortByHue uses the forward conversion to order
' colors by hue, then saturation, then value.
Imports System.Drawing

Namespace Extensions
Public Module ColorExtensions
    ''' <summary>
    ''' Saturation and value are produced in the range 0 to 1 and are read back assuming that range.
    ''' </summary>
    Public Structure HSV
        Public Hue As Double
        Public Saturation As Double
        Public Value As Double
    End Structure

#Region " Hue Saturation Value (HSV) functions"
    <Runtime.CompilerServices.Extension>
    Public Function ToSystemDrawingColor(ByRef mediaColor As System.Windows.Media.Color) As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(mediaColor.A, mediaColor.R, mediaColor.G, mediaColor.B)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSystemWindowsMediaColor(ByRef drawingColor As System.Drawing.Color) As System.Windows.Media.Color
        Return System.Windows.Media.Color.FromArgb(drawingColor.A, drawingColor.R, drawingColor.G, drawingColor.B)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToHSV(color As System.Windows.Media.Color) As HSV
        Return ToHSV(color.ToSystemDrawingColor)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToHSV(color As System.Drawing.Color) As HSV
        Dim result As HSV
        Dim SampleMax = Math.Max(color.R, Math.Max(color.G, color.B)), SampleMin As Byte = Math.Min(color.R, Math.Min(color.G, color.B))

        With result
            .Hue = color.GetHue()
            ' Black has a zero maximum, so it gets saturation 0 instead of dividing by zero; for
            ' 255,128,0 the result is 1 - 0/255 = 1.
            .Saturation = If(SampleMax = 0, 0, 1.0 - (1.0 * SampleMin / SampleMax))
            .Value = SampleMax / 255.0
        End With

        Return result
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSystemWindowsMediaColor(ByRef hsv As HSV) As System.Windows.Media.Color
        Dim hue As Double = hsv.Hue
        Dim brightness As Double = hsv.Value
        Dim saturation As Double = hsv.Saturation

        ' The hue wheel is split into six 60 degree sectors, and fraction is the position inside
        ' the current one; 360 wraps to sector 0. For example hue 90 at full saturation and value
        ' gives sector 1 and fraction 0.5, so valueByte 255, minByte 0 and fallingByte
        ' Convert.ToInt32(127.5) = 128, which yields 128,255,0.
        Dim sector As Integer = Convert.ToInt32(Math.Floor(hue / 60)) Mod 6
        Dim fraction As Double = hue / 60 - Math.Floor(hue / 60)
        Dim v As Double = brightness * 255
        Dim valueByte As Byte = CType(Convert.ToInt32(v), Byte)
        Dim minByte As Byte = CType(Convert.ToInt32(v * (1 - saturation)), Byte)
        Dim fallingByte As Byte = CType(Convert.ToInt32(v * (1 - fraction * saturation)), Byte)
        Dim risingByte As Byte = CType(Convert.ToInt32(v * (1 - (1 - fraction) * saturation)), Byte)

        ' Each sector puts the peak, the minimum and the rising or falling ramp in a different
        ' channel order; alpha is always 255, so transparency is lost on a round trip.
        If sector = 0 Then
            Return System.Windows.Media.Color.FromArgb(255, valueByte, risingByte, minByte)
        ElseIf sector = 1 Then
            Return System.Windows.Media.Color.FromArgb(255, fallingByte, valueByte, minByte)
        ElseIf sector = 2 Then
            Return System.Windows.Media.Color.FromArgb(255, minByte, valueByte, risingByte)
        ElseIf sector = 3 Then
            Return System.Windows.Media.Color.FromArgb(255, minByte, fallingByte, valueByte)
        ElseIf sector = 4 Then
            Return System.Windows.Media.Color.FromArgb(255, risingByte, minByte, valueByte)
        Else
            Return System.Windows.Media.Color.FromArgb(255, valueByte, minByte, fallingByte)
        End If
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToSystemDrawingColor(ByRef hsv As HSV) As System.Drawing.Color
        Return hsv.ToSystemWindowsMediaColor.ToSystemDrawingColor
    End Function
#End Region

#Region " Misc functions"
    ''' <summary>
    ''' Keeps each color with its HSV parts so the conversion runs once per color, not on every
    ''' comparison.
    ''' </summary>
    Private Class TempColorClass

        Public Property Color As System.Windows.Media.Color
        Public Property H As Double
        Public Property S As Double
        Public Property V As Double

    End Class

    <Runtime.CompilerServices.Extension>
    Public Function SortByHue(colors As IEnumerable(Of System.Windows.Media.Color)) As IEnumerable(Of System.Windows.Media.Color)
        If colors Is Nothing Then Return Nothing

        Dim tempColors As New List(Of TempColorClass)

        For Each c In colors
            Dim hsvValue As HSV = ToHSV(c)
            tempColors.Add(New TempColorClass With {.Color = c, .H = hsvValue.Hue, .S = hsvValue.Saturation, .V = hsvValue.Value})
        Next

        ' OrderBy is stable, so colors with equal hue, saturation and value keep their input
        ' order.
        Dim sorted = tempColors.OrderBy(Of Double)(Function(x) x.H).ThenBy(Of Double)(Function(x) x.S).ThenBy(Of Double)(Function(x) x.V)

        Dim result As New List(Of System.Windows.Media.Color)

        For Each s In sorted
            result.Add(s.Color)
        Next

        Return result
    End Function
#End Region

End Module
End Namespace
