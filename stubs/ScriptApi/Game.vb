' Stand-in for the game's script API: the player, the keys held down, the notices and the on-screen
' UI. Draw records what a frame drew instead of rendering it.
Imports System.Drawing
Imports System.Windows.Forms

Namespace GTA
    Public NotInheritable Class Game
        ''' <summary>The keys that the host's part holds down.</summary>
        Public Shared ReadOnly HeldKeys As New HashSet(Of Keys)
        Public Shared Property Player As Player

        Public Shared Function IsKeyPressed(key As Keys) As Boolean
            Return HeldKeys.Contains(key)
        End Function
    End Class

    Public Class Player
        Public Property Character As Ped
        Public Property Handle As Integer
        Public Property WantedLevel As Integer
        ''' <summary>The group that GET_PLAYER_GROUP returns, led by the player.</summary>
        Public Property Group As Integer = 1
    End Class

    Public NotInheritable Class UI
        Public Shared ReadOnly Notices As New List(Of String)
        ''' <summary>What the last frame drew, copied as it was then: each enabled container, then its items.</summary>
        Public Shared ReadOnly Drawn As New List(Of UIElement)

        Public Shared Sub Notify(message As String)
            Notices.Add(message)
            Console.WriteLine("Notice: " & message)
        End Sub
    End Class

    Public Enum Font
        ChaletLondon
        ChaletComprimeCologne
    End Enum

    Public MustInherit Class UIElement
        Public Property Enabled As Boolean = True
        Public Property Position As Point
        Public Property Color As Color

        Friend Function Copy() As UIElement
            Return DirectCast(MemberwiseClone(), UIElement)
        End Function
    End Class

    Public Class UIRectangle
        Inherits UIElement
        Public Property Size As Size

        Public Sub New()
        End Sub

        Public Sub New(position As Point, size As Size)
            Me.Position = position
            Me.Size = size
        End Sub
    End Class

    Public Class UIContainer
        Inherits UIRectangle
        Public ReadOnly Property Items As New List(Of UIElement)

        Public Sub Draw(offset As Size)
            If Not Enabled Then Return
            UI.Drawn.Add(Copy())
            UI.Drawn.AddRange(Items.Select(Function(item) item.Copy()))
        End Sub
    End Class

    Public Class UIText
        Inherits UIElement
        Public Property Caption As String
        Public Property Scale As Single
        Public Property Font As Font

        Public Sub New(caption As String, position As Point, scale As Single, color As Color)
            Me.Caption = caption
            Me.Position = position
            Me.Scale = scale
            Me.Color = color
        End Sub
    End Class
End Namespace
