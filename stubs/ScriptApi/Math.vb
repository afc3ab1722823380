' Stand-in for the game's script API: positions in the in-memory world, in metres.
Namespace GTA.Math
    Public Structure Vector3
        Private Shared ReadOnly random As New Random()
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function DistanceTo(other As Vector3) As Single
            Return CSng(System.Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2 + (Z - other.Z) ^ 2))
        End Function

        ''' <summary>A point at the given distance in a random direction on the same level.</summary>
        Public Function Around(distance As Single) As Vector3
            Dim angle = random.NextDouble() * 2 * System.Math.PI
            Return New Vector3(X + CSng(System.Math.Cos(angle) * distance), Y + CSng(System.Math.Sin(angle) * distance), Z)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.0}, {1:0.0}, {2:0.0})", X, Y, Z)
        End Function
    End Structure
End Namespace
