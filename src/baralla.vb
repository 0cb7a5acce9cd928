''' <summary>
''' Baralla de 52 cartes: 13 cartes de cada un dels 4 pals.
''' </summary>
Public Class baralla
    Private Const pals As String = "CDPT" 'Cors, Diamants, Piques i Trèvols

    'Retorna la carta número 1 a 52 com a text: el número de la carta (1 a 13) i la lletra del pal
    Public Function demanaCarta(ByVal numero As Integer) As String
        Return (((numero - 1) Mod 13) + 1).ToString & Mid(pals, ((numero - 1) \ 13) + 1, 1)
    End Function
End Class
