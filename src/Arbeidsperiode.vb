''' <summary>
''' Holds a titled work period as separate start and end hours and minutes, and builds a display
''' range string from them.
''' </summary>
Public Class Arbeidsperiode
    Public Property Key As String
    Public Property Tittel As String
    Public Property FraTime As Integer
    Public Property FraMinutt As Integer
    Public Property TilTime As Integer
    Public Property TilMinutt As Integer

    ''' <summary>
    ''' The string is rebuilt on every read from the four stored integers, so it always reflects
    ''' later property changes, and no range checks are made.
    ''' </summary>
    Public ReadOnly Property FraTil As String
        Get
            ' Each part is zero-padded only when it has one character, so 7, 5, 15, 30 gives
            ' "07:05 - 15:30". A value like -5 or 100 passes through unpadded.
            Dim ft As String = FraTime.ToString
            Dim fm As String = FraMinutt.ToString
            Dim tt As String = TilTime.ToString
            Dim tm As String = TilMinutt.ToString

            If ft.Length = 1 Then
                ft = "0" + ft
            End If
            If fm.Length = 1 Then
                fm = "0" + fm
            End If
            If tt.Length = 1 Then
                tt = "0" + tt
            End If
            If tm.Length = 1 Then
                tm = "0" + tm
            End If

            ' The result is returned as given without comparing the start to the end, so 22, 0, 6,
            ' 0 yields "22:00 - 06:00".
            Return ft + ":" + fm + " - " + tt + ":" + tm
        End Get
    End Property
End Class
