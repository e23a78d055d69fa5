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

End Module
