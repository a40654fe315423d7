''' <summary>
''' Hands out colors in rotation from a fixed 20-entry palette, using a shared counter that
''' PrintStringAndResetColor sets back to the start.
''' </summary>
Public Class ReportBasics
    Private Shared colorPalette() As String = {"#0060A1", "#3380B4", "#669FC6", "#99BFD9", "#CCDFEC", "#00824E", "#339B72", "#66B495", "#99CDB8", "#CCE6DC", "#E72714", "#EC5243", "#F07D72", "#F5A9A1", "#FAD414", "#00377C", "#335F96", "#6687B1", "#99AFCB", "#CCD7E5"}
    Private Shared count As Integer = 0

    Shared Function GetColor() As String
        ' The 21st call (count 20) wraps back to index 0 through the modulo.
        Dim result As String = colorPalette(count Mod colorPalette.Length)
        count += 1

        Return result
    End Function

    Shared Function PrintStringAndResetColor(ByVal str As String) As String
        count = 0
        Return str
    End Function
End Class
