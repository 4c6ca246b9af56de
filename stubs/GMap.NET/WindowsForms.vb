' Stand-in for GMap.NET's WinForms map control (GMap.NET.WindowsForms): the members the parts call.
' There are no map tiles here: the map is a blank background in EmptyTileColor (Web Mercator
' projection, Position at the centre), on which the overlays' markers and their tooltips are drawn.
' The left (DragButton) drag moves the map; markers report the mouse entering them.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms
Imports GMap.NET.MapProviders

Public Enum MouseWheelZoomType
    MousePositionAndCenter
End Enum

Public Delegate Sub TileCacheStart()
Public Delegate Sub TileCacheProgress(tilesLeft As Integer)
Public Delegate Sub TileCacheComplete()
Public Delegate Sub TileLoadStart()
Public Delegate Sub TileLoadComplete(ElapsedMilliseconds As Long)

''' <summary>The tile manager: with no tiles, nothing is ever cached and the callbacks stay silent.</summary>
Public Class GMaps
    Public Shared ReadOnly Instance As New GMaps()
    Public OnTileCacheStart As TileCacheStart
    Public OnTileCacheProgress As TileCacheProgress
    Public OnTileCacheComplete As TileCacheComplete

    ''' <summary>
    ''' An empty body: nothing is ever cached here, whereas GMap.NET's version stops a running
    ''' tile-caching job.
    ''' </summary>
    Public Sub CancelTileCaching()
    End Sub
End Class

Namespace WindowsForms

    Public Enum HelperLineOptions
        DontShow
    End Enum

    Public Enum ScaleModes
        [Integer]
    End Enum

    Public Enum MarkerTooltipMode
        OnMouseOver
        Never
        Always
    End Enum

    Public Delegate Sub MarkerEnter(item As GMapMarker)

    Public Class GMapControl
        Inherits UserControl

        Public Event OnMarkerEnter As MarkerEnter
        ''' <summary>
        ''' Neither tile event is ever raised in this stub, since no tiles load; GMap.NET's control
        ''' raises them around its tile loading.
        ''' </summary>
        Public Event OnTileLoadStart As TileLoadStart
        Public Event OnTileLoadComplete As TileLoadComplete

        Private _zoom As Double
        Private _position As PointLatLng = New PointLatLng(0, 0)
        Private _dragFrom As Point?

        Public Sub New()
            DoubleBuffered = True
            Overlays = New ObservableCollection(Of GMapOverlay)()
            AddHandler Overlays.CollectionChanged, Sub()
                                                       For Each o In Overlays
                                                           o.Control = Me
                                                       Next
                                                       Invalidate()
                                                   End Sub
        End Sub

        ''' <summary>
        ''' Bearing, GrayScaleMode and NegativeMode are only stored and drawing ignores them, where
        ''' GMap.NET rotates or recolours the map with them.
        ''' </summary>
        Public Property Bearing As Single
        Public Property CanDragMap As Boolean = True
        Public Property EmptyTileColor As Color = Color.Navy
        Public Property GrayScaleMode As Boolean
        Public Property HelperLineOption As HelperLineOptions
        Public Property LevelsKeepInMemory As Integer
        Public Property MarkersEnabled As Boolean = True
        Public Property MaxZoom As Integer = 17
        Public Property MinZoom As Integer = 2
        ''' <summary>
        ''' Only stored: this stub has no mouse-wheel handling, so the wheel never zooms the map,
        ''' unlike GMap.NET's control.
        ''' </summary>
        Public Property MouseWheelZoomType As MouseWheelZoomType
        Public Property NegativeMode As Boolean
        Public Property PolygonsEnabled As Boolean
        Public Property RetryLoadTile As Integer
        Public Property RoutesEnabled As Boolean
        Public Property ScaleMode As ScaleModes
        Public Property SelectedAreaFillColor As Color
        Public Property ShowTileGridLines As Boolean
        Public Property DisableFocusOnMouseEnter As Boolean
        Public Property MapProvider As GMapProvider
        Public Property DragButton As MouseButtons = MouseButtons.Right
        Public ReadOnly Property Overlays As ObservableCollection(Of GMapOverlay)

        Public ReadOnly Property Manager As GMaps
            Get
                Return GMaps.Instance
            End Get
        End Property

        Public Property Zoom As Double
            Get
                Return _zoom
            End Get
            Set(value As Double)
                ' Any value is kept as given, with no clamping to MinZoom and MaxZoom as GMap.NET
                ' does.
                _zoom = value
                Invalidate()
            End Set
        End Property

        Public Property Position As PointLatLng
            Get
                Return _position
            End Get
            Set(value As PointLatLng)
                _position = value
                Invalidate()
            End Set
        End Property

#Region " Projection "
        Private Const MaxLatitude As Double = 85.05112878

        Private ReadOnly Property WorldSize As Double
            Get
                Return 256 * Math.Pow(2, _zoom)
            End Get
        End Property

        Private Function ToWorld(p As PointLatLng) As PointF
            Dim sinLat = Math.Sin(Math.Max(-MaxLatitude, Math.Min(MaxLatitude, p.Lat)) * Math.PI / 180)
            Return New PointF(CSng((p.Lng + 180) / 360 * WorldSize),
                              CSng((0.5 - Math.Log((1 + sinLat) / (1 - sinLat)) / (4 * Math.PI)) * WorldSize))
        End Function

        Public Function FromLatLngToLocal(p As PointLatLng) As Point
            Dim w = ToWorld(p), c = ToWorld(_position)
            Return New Point(CInt(w.X - c.X + Width / 2), CInt(w.Y - c.Y + Height / 2))
        End Function

        Public Function FromLocalToLatLng(x As Integer, y As Integer) As PointLatLng
            Dim c = ToWorld(_position)
            Dim wx = c.X + x - Width / 2, wy = c.Y + y - Height / 2
            Dim n = Math.PI - 2 * Math.PI * wy / WorldSize
            Return New PointLatLng(Math.Atan(Math.Sinh(n)) * 180 / Math.PI, wx / WorldSize * 360 - 180)
        End Function
#End Region

        ''' <summary>
        ''' Centres on the visible markers of the overlay and takes the deepest zoom that shows them
        ''' all. False when the overlay has none.
        ''' </summary>
        Public Function ZoomAndCenterMarkers(overlayId As String) As Boolean
            Dim points = (From o In Overlays Where o.Id = overlayId From m In o.Markers Where m.IsVisible Select m.Position).ToList()
            If points.Count = 0 Then Return False
            Dim top = points.Max(Function(p) p.Lat), bottom = points.Min(Function(p) p.Lat)
            Dim left = points.Min(Function(p) p.Lng), right = points.Max(Function(p) p.Lng)
            _position = New PointLatLng((top + bottom) / 2, (left + right) / 2)
            Dim z = MaxZoom
            Do While z > MinZoom
                _zoom = z
                Dim a = FromLatLngToLocal(New PointLatLng(top, left)), b = FromLatLngToLocal(New PointLatLng(bottom, right))
                If a.X >= 0 AndAlso a.Y >= 0 AndAlso b.X <= Width AndAlso b.Y <= Height Then Exit Do
                z -= 1
            Loop
            Zoom = z
            Return True
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.Clear(EmptyTileColor)
            If MarkersEnabled Then
                For Each o In Overlays
                    For Each m In o.Markers.Where(Function(x) x.IsVisible)
                        m.LocalPosition = FromLatLngToLocal(m.Position)
                        ' Each tooltip is drawn straight after its own marker, so a marker drawn
                        ' later can cover it; GMap.NET draws all tooltips after all markers.
                        m.OnRender(e.Graphics)
                    Next
                Next
            End If
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If CanDragMap AndAlso e.Button = DragButton AndAlso Not AllMarkers.Any(Function(m) m.IsMouseOver) Then _dragFrom = e.Location
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If _dragFrom.HasValue Then
                Position = FromLocalToLatLng(Width \ 2 - (e.X - _dragFrom.Value.X), Height \ 2 - (e.Y - _dragFrom.Value.Y))
                _dragFrom = e.Location
            End If
            For Each m In AllMarkers
                m.LocalPosition = FromLatLngToLocal(m.Position)
                Dim over = m.IsVisible AndAlso m.Area.Contains(e.Location)
                If over AndAlso Not m.IsMouseOver Then
                    m.IsMouseOver = True
                    RaiseEvent OnMarkerEnter(m)
                    Invalidate()
                ElseIf m.IsMouseOver AndAlso Not over Then
                    m.IsMouseOver = False
                    Invalidate()
                End If
            Next
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            _dragFrom = Nothing
            MyBase.OnMouseUp(e)
        End Sub

        Private Function AllMarkers() As IEnumerable(Of GMapMarker)
            Return Overlays.SelectMany(Function(o) o.Markers).ToList()
        End Function
    End Class

    ''' <summary>A named layer of markers; a change to its markers redraws the control it is on.</summary>
    Public Class GMapOverlay
        Public ReadOnly Property Id As String
        Public ReadOnly Property Markers As New ObservableCollection(Of GMapMarker)
        Friend Property Control As GMapControl

        Public Sub New(id As String)
            Me.Id = id
            AddHandler Markers.CollectionChanged, Sub() Control?.Invalidate()
        End Sub
    End Class

    Public MustInherit Class GMapMarker
        Public Property Position As PointLatLng
        Public Property Tag As Object
        Public Property IsVisible As Boolean = True
        Public Property IsMouseOver As Boolean
        Public Property ToolTipMode As MarkerTooltipMode = MarkerTooltipMode.OnMouseOver
        Public Property ToolTip As ToolTips.GMapToolTip
        Public Property ToolTipText As String
        Public Property Size As New Size(16, 16)
        ''' <summary>Where the control last drew the marker's point.</summary>
        Public Property LocalPosition As Point

        Public Sub New(p As PointLatLng)
            Position = p
        End Sub

        Public ReadOnly Property Area As Rectangle
            Get
                Return New Rectangle(LocalPosition.X - Size.Width \ 2, LocalPosition.Y - Size.Height \ 2, Size.Width, Size.Height)
            End Get
        End Property

        ''' <summary>Draws the tooltip (always, or while the mouse is over the marker).</summary>
        Public Overridable Sub OnRender(g As Graphics)
            If ToolTip IsNot Nothing AndAlso Not String.IsNullOrEmpty(ToolTipText) AndAlso
               (ToolTipMode = MarkerTooltipMode.Always OrElse (ToolTipMode = MarkerTooltipMode.OnMouseOver AndAlso IsMouseOver)) Then
                ToolTip.OnRender(g)
            End If
        End Sub
    End Class

    Namespace Markers

        Public Enum GMarkerGoogleType
            blue_dot
            red_small
            gray_small
            green
        End Enum

        ''' <summary>A round pin in the colour its type names.</summary>
        Public Class GMarkerGoogle
            Inherits GMapMarker

            Public ReadOnly Property Type As GMarkerGoogleType

            Public Sub New(p As PointLatLng, type As GMarkerGoogleType)
                MyBase.New(p)
                Me.Type = type
                If type = GMarkerGoogleType.red_small OrElse type = GMarkerGoogleType.gray_small Then Size = New Size(12, 12)
            End Sub

            Public Overrides Sub OnRender(g As Graphics)
                ' A filled circle stands in for the pin bitmap that GMap.NET draws for each type.
                Dim colour = {Color.Blue, Color.Red, Color.Gray, Color.Green}(Type)
                Using b As New SolidBrush(colour)
                    g.FillEllipse(b, Area)
                End Using
                g.DrawEllipse(Pens.White, Area)
                MyBase.OnRender(g)
            End Sub
        End Class

    End Namespace

    Namespace ToolTips

        ''' <summary>The marker's ToolTipText beside it, in Foreground on Fill.</summary>
        Public Class GMapToolTip
            Public Property Marker As GMapMarker
            Public Property Fill As Brush = Brushes.White
            Public Property Foreground As Brush = Brushes.Navy
            Public Property Font As Font = SystemFonts.DefaultFont

            Public Sub New(marker As GMapMarker)
                Me.Marker = marker
            End Sub

            Public Overridable Sub OnRender(g As Graphics)
                Dim size = g.MeasureString(Marker.ToolTipText, Font)
                Dim box As New RectangleF(Marker.Area.Right + 4, Marker.Area.Top - size.Height, size.Width + 6, size.Height + 4)
                g.FillRectangle(Fill, box)
                g.DrawString(Marker.ToolTipText, Font, Foreground, box.X + 3, box.Y + 2)
            End Sub
        End Class

        ''' <summary>
        ''' Draws the same square box as GMapToolTip; GMap.NET's version rounds the corners.
        ''' </summary>
        Public Class GMapRoundedToolTip
            Inherits GMapToolTip

            Public Sub New(marker As GMapMarker)
                MyBase.New(marker)
            End Sub
        End Class

    End Namespace

End Namespace
