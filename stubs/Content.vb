' Stand-in for XNA 4.0's Microsoft.Xna.Framework.Content: loads the game's assets from the
' program's folder as PNG pictures, WAV sounds and XNA font descriptions, instead of .xnb files.
Imports System.Drawing
Imports System.IO
Imports System.Xml.Linq
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Graphics

Namespace Microsoft.Xna.Framework.Content

Public Class ContentManager
    Private ReadOnly loaded As New Dictionary(Of String, Object)()

    Public Property RootDirectory As String = ""

    ''' <summary>
    ''' Loads assetName (relative to the program's folder, "\" read as "/") once: Texture2D from
    ''' .png, SoundEffect from .wav, SpriteFont from .spritefont.
    ''' </summary>
    Public Function Load(Of T)(assetName As String) As T
        Dim asset As Object = Nothing
        If loaded.TryGetValue(assetName, asset) Then Return CType(asset, T)
        Dim name As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, RootDirectory, assetName.Replace("\"c, "/"c))
        Dim extension As String = If(GetType(T) Is GetType(Texture2D), ".png", If(GetType(T) Is GetType(SoundEffect), ".wav", ".spritefont"))
        If Not File.Exists(name & extension) Then Throw New ContentLoadException("Asset not found: " & assetName)
        If GetType(T) Is GetType(Texture2D) Then
            Using picture As New Bitmap(name & extension)
                asset = New Texture2D(picture)
            End Using
        ElseIf GetType(T) Is GetType(SoundEffect) Then
            asset = New SoundEffect()
        Else
            Dim description As XElement = XDocument.Load(name & extension).Descendants("Asset").Single()
            asset = New SpriteFont(description.Element("FontName").Value, CSng(Val(description.Element("Size").Value)))
        End If
        loaded.Add(assetName, asset)
        Return CType(asset, T)
    End Function
End Class

Public Class ContentLoadException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

End Namespace
