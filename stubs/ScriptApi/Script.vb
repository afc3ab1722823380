' Stand-in for the game's script API: the Script base class that the host creates, and the ini
' settings that it reads.
Imports System.IO
Imports System.Windows.Forms

Namespace GTA
    Public MustInherit Class Script
        Public Event Tick As EventHandler
        Public Event KeyDown As KeyEventHandler

        ''' <summary>Milliseconds between ticks; 0 ticks on every frame.</summary>
        Public Property Interval As Integer

        ''' <summary>The ini file named after the script's assembly, beside it.</summary>
        Public ReadOnly Property Settings As ScriptSettings

        Protected Sub New()
            Settings = ScriptSettings.Load(Path.ChangeExtension(Me.GetType().Assembly.Location, ".ini"))
        End Sub

        ''' <summary>
        ''' The stand-in world has nothing else to run while a script waits, so this returns at once.
        ''' </summary>
        Public Shared Sub Wait(ms As Integer)
        End Sub

        ''' <summary>Raised by the host's part.</summary>
        Public Sub DoTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Raised by the host's part.</summary>
        Public Sub DoKeyDown(e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub
    End Class

    ''' <summary>[section] and key=value lines of an ini file.</summary>
    Public Class ScriptSettings
        Private ReadOnly values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>A missing file gives empty settings, so every GetValue returns its default.</summary>
        Public Shared Function Load(fileName As String) As ScriptSettings
            Dim settings As New ScriptSettings()
            If Not File.Exists(fileName) Then Return settings
            Dim section = ""
            For Each raw In File.ReadAllLines(fileName)
                Dim line = raw.Trim()
                Dim at = line.IndexOf("="c)
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    section = line.Substring(1, line.Length - 2).Trim()
                ElseIf at > 0 Then
                    settings.values(section & "]" & line.Substring(0, at).Trim()) = line.Substring(at + 1).Trim()
                End If
            Next
            Return settings
        End Function

        Public Function GetValue(Of T)(section As String, name As String, defaultValue As T) As T
            Dim text As String = Nothing
            If Not values.TryGetValue(section & "]" & name, text) Then Return defaultValue
            If GetType(T).IsEnum Then Return CType([Enum].Parse(GetType(T), text, True), T)
            Return CType(Convert.ChangeType(text, GetType(T), Globalization.CultureInfo.InvariantCulture), T)
        End Function
    End Class
End Namespace
