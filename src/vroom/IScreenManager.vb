Imports Microsoft.Xna.Framework

Namespace vroom
''' <summary>
''' The screen manager as a game component: it adds no members of its own.
''' </summary>
Public Interface IScreenManager
    Inherits IGameComponent
End Interface
End Namespace
