' Stand-in for the VLC ActiveX player (AxAXVLC.AxVLCPlugin2, the AxHost wrapper of the VLC web plugin),
' which can't be had here. A plain control: its playlist keeps the stream addresses it is given, and the
' control shows the address it plays (or that it is stopped) as text. No video is decoded.
Namespace AxAXVLC

    Public Class AxVLCPlugin2
        Inherits Control

        Public Property Toolbar As Boolean
        Public ReadOnly Property playlist As VlcPlaylist

        Public Sub New()
            playlist = New VlcPlaylist(Me)
            BackColor = Color.Black
            ForeColor = Color.White
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, If(playlist.isPlaying, "VLC: " & playlist.items.current, "VLC: stop"), Font, ClientRectangle, ForeColor)
        End Sub
    End Class

    Public Class VlcPlaylist
        Private ReadOnly owner As Control
        Public ReadOnly Property items As New VlcPlaylistItems
        Public Property isPlaying As Boolean

        Public Sub New(ByVal owner As Control)
            Me.owner = owner
        End Sub

        Public ReadOnly Property itemCount As Integer
            Get
                Return items.count
            End Get
        End Property

        Public Function add(ByVal mrl As String) As Integer
            items.list.Add(mrl)
            Return items.list.Count - 1
        End Function

        Public Sub play()
            isPlaying = items.list.Count > 0
            owner.Invalidate()
        End Sub

        Public Sub [stop]()
            isPlaying = False
            owner.Invalidate()
        End Sub
    End Class

    Public Class VlcPlaylistItems
        Friend ReadOnly list As New List(Of String)

        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public ReadOnly Property current As String
            Get
                Return If(list.Count > 0, list(0), "")
            End Get
        End Property

        Public Sub clear()
            list.Clear()
        End Sub
    End Class

End Namespace
