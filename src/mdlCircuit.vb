Imports Microsoft.Xna.Framework

''' <summary>
''' Per-track start point, text position and line rectangle shared with Game.
''' </summary>
Module mdlcircuit
    Public startx As Integer
    Public starty As Integer
    Public windowx As Integer ' position du message à l'écran
    Public windowy As Integer
    Public rcline As Rectangle ' rc pour la ligne de départ

    ''' <summary>
    ''' Sets the start point, text position and finish box of track 1 to 8. The cars start 10 px
    ''' above and below the start point heading right; the box stands 40 px behind it, 60 px tall,
    ''' so a car reaches it only at the end of a lap.
    ''' </summary>
    Public Sub set_track(ByVal track As Integer)
        Select Case track
            Case 1 : startx = 400 : starty = 420 : windowx = 20 : windowy = 10
            Case 2 : startx = 300 : starty = 80 : windowx = 600 : windowy = 420
            Case 3 : startx = 500 : starty = 440 : windowx = 20 : windowy = 20
            Case 4 : startx = 150 : starty = 250 : windowx = 620 : windowy = 20
            Case 5 : startx = 600 : starty = 120 : windowx = 20 : windowy = 440
            Case 6 : startx = 350 : starty = 300 : windowx = 650 : windowy = 440
            Case 7 : startx = 250 : starty = 430 : windowx = 600 : windowy = 20
            Case 8 : startx = 450 : starty = 70 : windowx = 20 : windowy = 400
        End Select
        rcline = New Rectangle(startx - 40, starty - 30, 10, 60)
    End Sub

End Module
