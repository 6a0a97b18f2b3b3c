' Stand-in for GMap.NET (GMap.NET.Core and GMap.NET.WindowsForms), which no registry serves: the map control
' with the members 004's designer and its refresh use. It keeps overlays of markers, the position and the zoom,
' and draws the markers (Web Mercator, as GMap.NET places them) on a blank background of EmptyTileColor, with a
' marker's ToolTipText beside it when its ToolTipMode is Always. No tiles are loaded.
Imports System.Collections.ObjectModel

Namespace GMap.NET
    Public Structure PointLatLng
        Public Property Lat As Double
        Public Property Lng As Double

        Public Sub New(lat As Double, lng As Double)
            Me.Lat = lat
            Me.Lng = lng
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{{Lat={0}, Lng={1}}}", Lat, Lng)
        End Function
    End Structure

    Public Enum MouseWheelZoomType
        MousePositionAndCenter
        MousePositionWithoutCenter
        ViewCenter
    End Enum
End Namespace

Namespace GMap.NET.WindowsForms
    Public Enum HelperLineOptions
        DontShow
        ShowAlways
        ShowOnModifierKey
    End Enum

    Public Enum ScaleModes
        [Integer]
        Fractional
    End Enum

    Public Enum MarkerTooltipMode
        OnMouseOver
        Never
        Always
    End Enum

    Public MustInherit Class GMapMarker
        Private _position As PointLatLng
        Public Property Overlay As GMapOverlay
        Public Property ToolTipText As String
        Public Property ToolTipMode As MarkerTooltipMode = MarkerTooltipMode.OnMouseOver

        Protected Sub New(pos As PointLatLng)
            _position = pos
        End Sub

        Public Property Position As PointLatLng
            Get
                Return _position
            End Get
            Set(value As PointLatLng)
                _position = value
                If Overlay IsNot Nothing AndAlso Overlay.Control IsNot Nothing Then Overlay.Control.Invalidate()
            End Set
        End Property

        ' Draws the marker with its tip at the given point.
        Public MustOverride Sub OnRender(g As Graphics, punto As Point)
    End Class

    Public Class GMapOverlay
        Public Property Id As String
        Public Property Control As GMapControl
        Public ReadOnly Property Markers As New ObservableCollection(Of GMapMarker)

        Public Sub New(id As String)
            Me.Id = id
            AddHandler Markers.CollectionChanged,
                Sub(sender, e)
                    If e.NewItems IsNot Nothing Then
                        For Each m As GMapMarker In e.NewItems
                            m.Overlay = Me
                        Next
                    End If
                    If Control IsNot Nothing Then Control.Invalidate()
                End Sub
        End Sub
    End Class

    Public Class GMapControl
        Inherits UserControl

        Private _position As PointLatLng
        Private _zoom As Double
        Public ReadOnly Property Overlays As New ObservableCollection(Of GMapOverlay)

        ' Designer properties; the stand-in keeps them.
        Public Property Bearing As Single
        Public Property CanDragMap As Boolean = True
        Public Property EmptyTileColor As Color = Color.Navy
        Public Property GrayScaleMode As Boolean
        Public Property HelperLineOption As HelperLineOptions = HelperLineOptions.DontShow
        Public Property LevelsKeepInMemmory As Integer = 5
        Public Property MarkersEnabled As Boolean = True
        Public Property MaxZoom As Integer = 17
        Public Property MinZoom As Integer = 2
        Public Property MouseWheelZoomEnabled As Boolean = True
        Public Property MouseWheelZoomType As MouseWheelZoomType = MouseWheelZoomType.MousePositionAndCenter
        Public Property NegativeMode As Boolean
        Public Property PolygonsEnabled As Boolean = True
        Public Property RetryLoadTile As Integer
        Public Property RoutesEnabled As Boolean = True
        Public Property ScaleMode As ScaleModes = ScaleModes.Integer
        Public Property SelectedAreaFillColor As Color
        Public Property ShowTileGridLines As Boolean

        Public Sub New()
            DoubleBuffered = True
            AddHandler Overlays.CollectionChanged,
                Sub(sender, e)
                    If e.NewItems IsNot Nothing Then
                        For Each o As GMapOverlay In e.NewItems
                            o.Control = Me
                        Next
                    End If
                    Invalidate()
                End Sub
        End Sub

        Public Property Position As PointLatLng
            Get
                Return _position
            End Get
            Set(value As PointLatLng)
                _position = value
                Invalidate()
            End Set
        End Property

        ' Kept between MinZoom and MaxZoom, as GMap.NET does.
        Public Property Zoom As Double
            Get
                Return _zoom
            End Get
            Set(value As Double)
                _zoom = Math.Max(MinZoom, Math.Min(MaxZoom, value))
                Invalidate()
            End Set
        End Property

        ' Pixel of a point in the whole world map at the current zoom (256-pixel tiles, Web Mercator).
        Private Function Pixel(p As PointLatLng) As PointF
            Dim size As Double = 256 * Math.Pow(2, _zoom)
            Dim lat As Double = Math.Max(-85.05112878, Math.Min(85.05112878, p.Lat)) * Math.PI / 180
            Dim x As Double = (p.Lng + 180) / 360 * size
            Dim y As Double = (1 - Math.Log(Math.Tan(lat) + 1 / Math.Cos(lat)) / Math.PI) / 2 * size
            Return New PointF(CSng(x), CSng(y))
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.Clear(EmptyTileColor)
            If Not MarkersEnabled Then Exit Sub
            Dim centro As PointF = Pixel(_position)
            For Each capa As GMapOverlay In Overlays
                For Each marca As GMapMarker In capa.Markers
                    Dim p As PointF = Pixel(marca.Position)
                    Dim punto As New Point(CInt(p.X - centro.X + Width / 2), CInt(p.Y - centro.Y + Height / 2))
                    marca.OnRender(e.Graphics, punto)
                    If marca.ToolTipMode = MarkerTooltipMode.Always AndAlso Not String.IsNullOrEmpty(marca.ToolTipText) Then
                        e.Graphics.DrawString(marca.ToolTipText, Font, Brushes.White, punto.X + 10, punto.Y - 10)
                    End If
                Next
            Next
        End Sub
    End Class
End Namespace

Namespace GMap.NET.WindowsForms.Markers
    Public Enum GMarkerGoogleType
        red
    End Enum

    Public Class GMarkerGoogle
        Inherits GMapMarker

        Public ReadOnly Property Type As GMarkerGoogleType

        Public Sub New(p As PointLatLng, type As GMarkerGoogleType)
            MyBase.New(p)
            Me.Type = type
        End Sub

        ' A pin: a red disc with its tip at the position.
        Public Overrides Sub OnRender(g As Graphics, punto As Point)
            g.FillPolygon(Brushes.Red, New Point() {punto, New Point(punto.X - 6, punto.Y - 12), New Point(punto.X + 6, punto.Y - 12)})
            g.FillEllipse(Brushes.Red, punto.X - 8, punto.Y - 24, 16, 16)
            g.FillEllipse(Brushes.White, punto.X - 3, punto.Y - 19, 6, 6)
        End Sub
    End Class
End Namespace
