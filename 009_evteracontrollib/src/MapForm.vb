' Shows a map window for one emergency, drawing markers for whoever raised it, for the local user
' and for anyone who responds, and lets a user drag a marker while reporting its new position
' through events. Callers first call RaisedByMe or RaisedBy, which bind the form to an emergency
' id in a shared registry, record whether the emergency was raised locally or remotely, and
' remember the emergency marker's tag; later calls such as Cancelled, IWillAttend and AttendedBy
' restyle that same marker by its tag. Every marker goes through Plot, which builds a freshly
' styled marker from NewMarker and either adds it or swaps it into the place of the marker with
' the same tag. Tile loading and caching callbacks are queued onto the UI thread to show or hide
' status labels.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports GMap.NET
Imports GMap.NET.WindowsForms

Imports GMap.NET.WindowsForms.Markers
Imports GMap.NET.WindowsForms.ToolTips
Imports evtera.data
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Microsoft.SqlServer.Types

Public Class MapForm
   'sort of singleton tracking
   Private Shared ReadOnly Instances As New Dictionary(Of Guid, MapForm)

#Region " Events "
   ''' <summary>
   ''' Local is set by RaisedByMe and Remote by RaisedBy; since Local is the default value, it also
   ''' applies before either is called.
   ''' </summary>
   Public Enum Localities
      Local
      Remote
   End Enum

   ''' <summary>
   ''' Raised on each mouse move while a marker is dragged, with the pointer's position converted to
   ''' SqlGeography; MarkerPositionMoved follows once on release.
   ''' </summary>
   Public Event MarkerPositionMoving(ByVal sender As Object, ByVal e As MapMarkerPositionMoveEventArgs)
   Public Event MarkerPositionMoved(ByVal sender As Object, ByVal e As MapMarkerPositionMoveEventArgs)
#End Region

#Region " Member Variables "
   Private _overlay As GMapOverlay
   ''' <summary>
   ''' Written by the cache progress callback and read by TileCacheProgress when it runs on the UI
   ''' thread, so the label shows whatever count is stored at that moment.
   ''' </summary>
   Private _tilesLeftToCache As Integer
   Private _allowMarkerRepositioning As Boolean
   Private _emergencyId As Guid = Guid.Empty
   Private _locality As Localities
   ''' <summary>
   ''' Tag of the emergency marker, set by RaisedByMe or RaisedBy; Cancelled, IWillAttend and
   ''' AttendedBy use it to find and restyle that marker, so one of the two raise methods has to be
   ''' called before them.
   ''' </summary>
   Private _emergencyHere As String
#End Region

#Region " Constructor "
   Public Sub New()
      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      _overlay = New GMapOverlay("markers")
      ' The tile cache manager reports start, progress and completion through these callbacks,
      ' each of which only hands work to the UI thread via BeginInvoke.
      myMap.Manager.OnTileCacheStart = AddressOf myMap_OnTileCacheStart
      myMap.Manager.OnTileCacheProgress = AddressOf myMap_OnTileCacheProgress
      myMap.Manager.OnTileCacheComplete = AddressOf myMap_OnTileCacheComplete
   End Sub

   Public Property AllowMarkerRepositioning() As Boolean
      Get
         Return _allowMarkerRepositioning
      End Get
      Set(ByVal value As Boolean)
         _allowMarkerRepositioning = value
      End Set
   End Property

#Region " Intersting Namings "
   ''' <summary>
   ''' Builds the key for one station and login session: the adapter address text, a slash, then the
   ''' SID string. The same pair always yields the same tag, which is how Plot finds and replaces an
   ''' existing marker instead of adding a second one. Nothing for either argument throws before any
   ''' marker work is done.
   ''' </summary>
   Private Function MarkerIdTag(ByVal p As PhysicalAddress, ByVal sid As SecurityIdentifier) As String
      If p Is Nothing Then
         Throw New ArgumentNullException("p")
      End If
      If sid Is Nothing Then
         Throw New ArgumentNullException("sid")
      End If
      Return $"{p}/{sid}"
   End Function

   Public ReadOnly Property EmergencyId As Guid
      Get
         Return _emergencyId
      End Get
   End Property

   Public ReadOnly Property Locality() As Localities
      Get
         Return _locality
      End Get
   End Property

   ''' <summary>
   ''' Records the id for EmergencyId and registers this form under it. If the id is already
   ''' registered, the existing entry is kept, so FindByEmergencyId returns the first form bound to
   ''' that id.
   ''' </summary>
   Private Sub BindTo(ByVal newEmergencyId As Guid)
      _emergencyId = newEmergencyId
      If Instances.ContainsKey(newEmergencyId) = False Then
         Instances.Add(newEmergencyId, Me)
      End If
   End Sub

   ''' <summary>
   ''' Returns Nothing for an unregistered id instead of throwing.
   ''' </summary>
   Public Shared Function FindByEmergencyId(ByVal id As Guid) As MapForm
      If Instances.ContainsKey(id) = False Then
         Return Nothing
      End If
      Return Instances.Item(id)
   End Function
#End Region
#End Region

#Region " Who Is "
   ''' <summary>
   ''' Returns True as soon as any marker in the overlay is visible, and False for an empty overlay.
   ''' The loop variable is typed GMarkerGoogle, which matches every marker Plot adds because they
   ''' all come from NewMarker.
   ''' </summary>
   Public Function SomethingToSee() As Boolean
      For Each m As GMarkerGoogle In _overlay.Markers
         If m.IsVisible Then
            Return True
         End If
      Next
      Return False
   End Function
#End Region

#Region " Form Management "
   Public Sub AlignTo(ByVal control As System.Windows.Forms.Control)
      ' Left and Bottom are relative to the control's parent, so the point is converted with the
      ' parent's PointToScreen; the form's top-left corner then sits just under the control's
      ' bottom-left corner. The control must have a parent.
      Dim screenLocation As New Point(control.Left, control.Bottom)
      screenLocation = control.Parent.PointToScreen(screenLocation)
      Me.Location = screenLocation
   End Sub
#End Region

#Region " Markers "
   ''' <summary>
   ''' The first six values are single bits and the combined names are their sums, for example
   ''' MyLocation_Emergency = 1 + 4 = 5 and RemoteLocation_Emergency_Cancelled = 2 + 4 + 8 = 14.
   ''' NewMarker matches exact values only.
   ''' </summary>
   <FlagsAttribute()> _
   Private Enum MarkerTypes
      MyLocation = 1
      RemoteLocation = 2

      Emergency = 4
      Cancelled = 8
      AllClear = 16
      Attendee = 32

      MyLocation_Emergency = 5
      MyLocation_Emergency_Cancelled = 13
      MyLocation_Emergency_AllClear = 17
      MyLocation_Attending = 1 Or 32

      RemoteLocation_Emergency = 6
      RemoteLocation_Emergency_Cancelled = 14
      RemoteLocation_Emergency_AllClear = 22
      RemoteLocation_Attending = 2 Or 32
   End Enum

   ''' <summary>
   ''' Returns a new marker styled for one exact MarkerTypes value, with an empty position that Plot
   ''' fills in. A value without its own case, such as Emergency alone (4), throws
   ''' ArgumentOutOfRangeException. Plain remote and remote attendee markers show their tooltip only
   ''' on mouse over; all other styles always show it.
   ''' </summary>
   Private Function NewMarker(type As MarkerTypes) As GMarkerGoogle
      Select Case type
         Case MarkerTypes.MyLocation
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.blue_dot)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.LightBlue)
               .ToolTip.Foreground = New SolidBrush(Color.Blue)
            End With
            Return marker
         Case MarkerTypes.MyLocation_Emergency
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.red_small)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.LightPink)
               .ToolTip.Foreground = New SolidBrush(Color.Red)
            End With
            Return marker

         Case MarkerTypes.MyLocation_Emergency_Cancelled
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.red_small)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.Yellow)
               .ToolTip.Foreground = New SolidBrush(Color.Brown)
            End With
            Return marker
         Case MarkerTypes.MyLocation_Emergency_AllClear
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.red_small)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.White)
               .ToolTip.Foreground = New SolidBrush(Color.Black)
            End With
            Return marker
         Case MarkerTypes.MyLocation_Attending
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.blue_dot)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.LightGreen)
               .ToolTip.Foreground = New SolidBrush(Color.Green)
            End With
            Return marker

         Case MarkerTypes.RemoteLocation
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.gray_small)
            With marker
               .ToolTipMode = MarkerTooltipMode.OnMouseOver
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.LightGray)
               .ToolTip.Foreground = New SolidBrush(Color.Black)
            End With
            Return marker
         Case MarkerTypes.RemoteLocation_Emergency
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.red_small)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.LightPink)
               .ToolTip.Foreground = New SolidBrush(Color.Red)
            End With
            Return marker

         Case MarkerTypes.RemoteLocation_Emergency_Cancelled
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.red_small)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.Yellow)
               .ToolTip.Foreground = New SolidBrush(Color.Brown)
            End With
            Return marker
         Case MarkerTypes.RemoteLocation_Emergency_AllClear
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.red_small)
            With marker
               .ToolTipMode = MarkerTooltipMode.Always
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.White)
               .ToolTip.Foreground = New SolidBrush(Color.Black)
            End With
            Return marker
         Case MarkerTypes.RemoteLocation_Attending
            Dim marker = New GMarkerGoogle(GMap.NET.PointLatLng.Empty, GMarkerGoogleType.green)
            With marker
               .ToolTipMode = MarkerTooltipMode.OnMouseOver
               .ToolTip = New GMapRoundedToolTip(marker)
               .ToolTip.Fill = New SolidBrush(Color.LightGreen)
               .ToolTip.Foreground = New SolidBrush(Color.Green)
            End With
            Return marker
         Case Else
            Throw New ArgumentOutOfRangeException("type")
      End Select
   End Function
   ''' <summary>
   ''' Draws or updates the marker for idTag. An empty position removes any existing marker with
   ''' that tag and stops there. Otherwise a new marker is built and either appended, followed by
   ''' ZoomAndCenter, or written into the existing marker's slot, which keeps list order and leaves
   ''' the view where it is.
   ''' </summary>
   Private Sub Plot(ByVal type As MarkerTypes, ByVal position As PointLatLng, ByVal locationNameText As String, ByVal idTag As String)
      Dim marker As GMapMarker = FindMarkerByIdTag(idTag)

      If position.IsEmpty Then
         If marker IsNot Nothing Then
            _overlay.Markers.Remove(marker)
         End If
         Return
      End If

      ' A fresh marker is made each time rather than restyling the old one, because icon and
      ' tooltip style are fixed inside NewMarker.
      Dim newMarker As GMarkerGoogle = Me.NewMarker(type)
      newMarker.Tag = idTag
      newMarker.Position = position
      newMarker.ToolTipText = locationNameText

      If marker Is Nothing Then
         _overlay.Markers.Add(newMarker)
         ZoomAndCenter()
      Else
         _overlay.Markers(_overlay.Markers.IndexOf(marker)) = newMarker
      End If
   End Sub
   ''' <summary>
   ''' Linear search returning the first marker whose Tag equals idTag, or Nothing when none does.
   ''' </summary>
   Private Function FindMarkerByIdTag(ByVal idTag As String) As Object
      For Each x As GMapMarker In _overlay.Markers
         If x.Tag = idTag Then
            Return x
         End If
      Next
      Return Nothing
   End Function
#Region " public overloaded "
   ''' <summary>
   ''' Marks the emergency as raised on this station, binds the form to id, and draws the emergency
   ''' marker labelled "You" at the converted position.
   ''' </summary>
   Public Sub RaisedByMe(ByVal id As Guid, ByVal position As SqlGeography, ByVal stationId As PhysicalAddress, ByVal loginSessionSID As SecurityIdentifier)
      _locality = Localities.Local
      BindTo(id)
      Dim idTag As String = MarkerIdTag(stationId, loginSessionSID)
      _emergencyHere = idTag
      Plot(MarkerTypes.MyLocation_Emergency, GeoCoding.SQLGeographyToPointLatLng(position), "You", idTag)
   End Sub
   ''' <summary>
   ''' Remote counterpart of RaisedByMe: the same binding and tag handling, with a remote emergency
   ''' marker labelled with the requester's name.
   ''' </summary>
   Public Sub RaisedBy(ByVal id As Guid, ByVal name As String, ByVal position As SqlGeography, ByVal stationId As PhysicalAddress, ByVal loginSessionSID As SecurityIdentifier)
      _locality = Localities.Remote
      BindTo(id)
      Dim idTag As String = MarkerIdTag(stationId, loginSessionSID)
      _emergencyHere = idTag
      Plot(MarkerTypes.RemoteLocation_Emergency, GeoCoding.SQLGeographyToPointLatLng(position), "Assistance required by " & name, idTag)
   End Sub

   ''' <summary>
   ''' Plots the local user's plain location marker under its own tag; _emergencyHere is left
   ''' unchanged.
   ''' </summary>
   Public Sub MyLocation(ByVal name As String, ByVal position As SqlGeography, ByVal stationId As PhysicalAddress, ByVal loginSessionSID As SecurityIdentifier)
      Dim idTag As String = MarkerIdTag(stationId, loginSessionSID)
      Plot(MarkerTypes.MyLocation, GeoCoding.SQLGeographyToPointLatLng(position), name, idTag)
   End Sub
   ''' <summary>
   ''' Restyles the emergency marker as cancelled at the given position, choosing the local or
   ''' remote style from Locality. Because the tag is _emergencyHere, the existing emergency marker
   ''' is replaced in place, and an empty position removes it.
   ''' </summary>
   Public Sub Cancelled(ByVal name As String, ByVal position As SqlGeography)
      Select Case Locality
         Case Localities.Local
            Plot(MarkerTypes.MyLocation_Emergency_Cancelled, GeoCoding.SQLGeographyToPointLatLng(position), "Cancelled by you", _emergencyHere)
         Case Localities.Remote
            Plot(MarkerTypes.RemoteLocation_Emergency_Cancelled, GeoCoding.SQLGeographyToPointLatLng(position), "Cancelled by " + name, _emergencyHere)
      End Select
   End Sub
   ''' <summary>
   ''' Plots the local user's responder marker, then re-plots the emergency marker at its current
   ''' position in the all-clear style, with the responder count as its tooltip. If no marker
   ''' carries _emergencyHere, only the responder marker is drawn.
   ''' </summary>
   Public Sub IWillAttend(ByVal position As SqlGeography, ByVal stationId As PhysicalAddress, ByVal loginSessionSID As SecurityIdentifier, ByVal totalAttendees As Integer)
      Dim idTag As String = MarkerIdTag(stationId, loginSessionSID)
      Plot(MarkerTypes.MyLocation_Attending, GeoCoding.SQLGeographyToPointLatLng(position), "You responded", idTag)
      Dim markerFromEmergency As GMapMarker = FindMarkerByIdTag(_emergencyHere)
      If (markerFromEmergency IsNot Nothing) Then Plot(MarkerTypes.RemoteLocation_Emergency_AllClear, markerFromEmergency.Position, totalAttendees & " responded", markerFromEmergency.Tag)
   End Sub
   ''' <summary>
   ''' Works like IWillAttend for a remote responder, except that the emergency marker's all-clear
   ''' style follows _locality. For example, with 3 total attendees the emergency tooltip becomes "3
   ''' responded".
   ''' </summary>
   Public Sub AttendedBy(ByVal name As String, ByVal position As SqlGeography, ByVal stationId As PhysicalAddress, ByVal loginSessionSID As SecurityIdentifier, ByVal totalAttendees As Integer)
      Dim idTag As String = MarkerIdTag(stationId, loginSessionSID)
      Plot(MarkerTypes.RemoteLocation_Attending, GeoCoding.SQLGeographyToPointLatLng(position), name & " responded", idTag)
      Dim markerFromEmergency As GMapMarker = FindMarkerByIdTag(_emergencyHere)
      If (markerFromEmergency IsNot Nothing) Then
         Dim markerType As MarkerTypes
         Select Case _locality
            Case Localities.Local : markerType = MarkerTypes.MyLocation_Emergency_AllClear
            Case Localities.Remote : markerType = MarkerTypes.RemoteLocation_Emergency_AllClear
         End Select
         Plot(markerType, markerFromEmergency.Position, totalAttendees & " responded", markerFromEmergency.Tag)
      End If
   End Sub
#End Region
#End Region

#Region " Navigation "
   ''' <remarks>
   ''' GMapControl.ZoomAndCenterMarkers - Does not center if there is only one marker in the specified overlay. This resulted in
   ''' the last location stored is the spot displayed, which is by definition of, an outdated location if the marker is moved.
   ''' The work around is to zoom into the marker, GMap.NET will center around the area in the current view.
   ''' </remarks>
   Public Sub ZoomAndCenter()
      ' Plot and Load both call this, so it returns early if the map control does not exist.
      If myMap Is Nothing Then Exit Sub

      myMap.ZoomAndCenterMarkers(_overlay.Id)
      ' Backs out a quarter of a zoom level but never below MinZoom: with MinZoom 2, a zoom of 12
      ' becomes 11.75, while 2.1 would give 1.85 and is clamped to 2.
      If myMap.Zoom - 0.25 >= myMap.MinZoom Then
         myMap.Zoom -= 0.25
      Else
         myMap.Zoom = myMap.MinZoom
      End If
   End Sub
#End Region


   Private Sub MapForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
      'clean myMap and If included tile cache
      Try
         ' Any exception from cancelling tile caching is ignored so that the registry removal
         ' below still runs.
         myMap.Manager.CancelTileCaching()
      Catch ex As Exception

      End Try
      ' Removes the registry entry for this form's EmergencyId.
      Instances.Remove(EmergencyId)
   End Sub

   Private Sub MapForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
      ' A user close only hides the form and cancels the close, so its markers and registration
      ' survive and it can be shown again; FormClosed therefore runs only for other close reasons.
      If e.CloseReason = CloseReason.UserClosing Then
         Me.Hide()
         e.Cancel = True
      End If
   End Sub

   Private Sub MapForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      Me.Icon = My.Resources.nonlocalisable.ralrobex

      ' Parenting the label to the map lets its transparent background show the map beneath it.
      Me.Cache_label.Parent = Me.myMap
      Me.Cache_label.BackColor = Color.Transparent

      With myMap
         .DisableFocusOnMouseEnter = True
         .MapProvider = site_settings.Fetch().MapProviderInstance
         .DragButton = MouseButtons.Left

         ' Zoom limits come from the configured map provider; its MaxZoom is nullable, so the
         ' control keeps its own maximum when the provider gives none.
         .MinZoom = .MapProvider.MinZoom
         If .MapProvider.MaxZoom IsNot Nothing Then
            .MaxZoom = .MapProvider.MaxZoom.Value
         End If

         ' The overlay is attached here, and ZoomAndCenter follows so that markers plotted before
         ' the form loaded are framed.
         .Overlays.Add(_overlay)

         ZoomAndCenter()
      End With
   End Sub


   ''' <summary>
   ''' Centres on the double-clicked point and zooms in one level, clamped at MaxZoom: with MaxZoom
   ''' 18, a zoom of 17.5 goes to 18 instead of 18.5.
   ''' </summary>
   Private Sub myMap_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseDoubleClick
      Dim clickedPoint As PointLatLng = myMap.FromLocalToLatLng(e.X, e.Y)
      myMap.Position = clickedPoint
      If myMap.Zoom + 1 > myMap.MaxZoom Then
         myMap.Zoom = myMap.MaxZoom
      Else
         myMap.Zoom += 1
      End If
   End Sub

   ''' <summary>
   ''' Drag state: currentMarker is the last marker the pointer entered, and isDraggingMarker is set
   ''' on a left press over it and cleared on release.
   ''' </summary>
   Private isDraggingMarker As Boolean = False
   Private currentMarker As GMapMarker = Nothing
   Private Sub myMap_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseDown
      If _allowMarkerRepositioning = False Then Exit Sub

      If e.Button = MouseButtons.Left Then
         ' A drag starts only if the pointer is still over the marker it last entered; having
         ' entered that marker earlier is not enough.
         If currentMarker IsNot Nothing AndAlso currentMarker.IsMouseOver Then
            isDraggingMarker = True
         End If
      End If
   End Sub

   Private Sub myMap_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseMove
      If _allowMarkerRepositioning = False Then Exit Sub

      If e.Button = MouseButtons.Left AndAlso isDraggingMarker AndAlso currentMarker IsNot Nothing Then
         ' Moves the marker to the pointer's map position and repaints before reporting, so
         ' listeners receive the position that is drawn.
         currentMarker.Position = myMap.FromLocalToLatLng(e.X, e.Y)
         myMap.Refresh()
         RaiseEvent MarkerPositionMoving(Me, New MapMarkerPositionMoveEventArgs() With {.Position = GeoCoding.PointLatLngToSQLGeography(currentMarker.Position)})
      End If
   End Sub

   Private Sub myMap_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myMap.MouseUp
      If _allowMarkerRepositioning = False Then Exit Sub

      If isDraggingMarker = False Then Exit Sub

      If e.Button = MouseButtons.Left Then
         ' Reports the final position once, then resets the drag state so the next drag must enter
         ' a marker again.
         RaiseEvent MarkerPositionMoved(Me, New MapMarkerPositionMoveEventArgs() With {.Position = GeoCoding.PointLatLngToSQLGeography(currentMarker.Position)})
         isDraggingMarker = False
         currentMarker = Nothing
      End If
   End Sub

   Private Sub myMap_OnMarkerEnter(ByVal item As GMapMarker) Handles myMap.OnMarkerEnter
      ' The tracked marker is not swapped while a drag is in progress, so passing over other
      ' markers does not change which one moves.
      If isDraggingMarker = False Then
         currentMarker = item
      End If
   End Sub

#Region " Delegates "
   ''' <summary>
   ''' Each MethodInvoker field is created once and reused for every BeginInvoke call. The label
   ''' handlers ignore any exception, and Application.DoEvents lets the label repaint at once.
   ''' </summary>
   Private TileCacheStartDelegate As New MethodInvoker(AddressOf TileCacheStart)
   Private Sub TileCacheStart()
      Try
         Me.Cache_label.Text = "Caching ..."
         Me.Cache_label.Visible = True
         Application.DoEvents()
      Catch ex As Exception
      End Try
   End Sub

   Private TileCacheProgressDelegate As New MethodInvoker(AddressOf TileCacheProgress)
   Private Sub TileCacheProgress()
      Try
         Me.Cache_label.Text = $"Caching {_tilesLeftToCache} ..."
         Me.Cache_label.Visible = True
         Application.DoEvents()
      Catch ex As Exception
      End Try
   End Sub

   Private TileCacheCompleteDelegate As New MethodInvoker(AddressOf TileCacheComplete)
   Private Sub TileCacheComplete()
      Try
         Me.Cache_label.Visible = False
         Application.DoEvents()
      Catch ex As Exception
      End Try
   End Sub


   Private LoadStartDelegate As New MethodInvoker(AddressOf LoadStart)
   Private Sub LoadStart()
      Try
         Me.Loading_Label.Visible = True
         Application.DoEvents()
      Catch ex As Exception
      End Try
   End Sub

   Private LoadCompleteDelegate As New MethodInvoker(AddressOf LoadComplete)
   Private Sub LoadComplete()
      Try
         Me.Loading_Label.Visible = False
         Application.DoEvents()
      Catch ex As Exception
      End Try
   End Sub

   ''' <summary>
   ''' Tile load notifications are queued onto the UI thread with BeginInvoke; an exception, such as
   ''' the one thrown when the form has no window handle yet, is ignored.
   ''' </summary>
   Private Sub myMap_OnTileLoadStart() Handles myMap.OnTileLoadStart
      Try
         Me.BeginInvoke(LoadStartDelegate)
      Catch ex As Exception

      End Try
   End Sub

   Private Sub myMap_OnTileLoadComplete(ElapsedMilliseconds As Long) Handles myMap.OnTileLoadComplete
      Try
         Me.BeginInvoke(LoadCompleteDelegate)
      Catch ex As Exception
      End Try
   End Sub
#End Region

#Region " Base object raising events that MapForm is handling "
   Private Sub myMap_OnTileCacheStart()
      Try
         Me.BeginInvoke(TileCacheStartDelegate)
      Catch ex As Exception
      End Try
   End Sub

   ''' <summary>
   ''' The count is stored before the update is queued, because the MethodInvoker delegate takes no
   ''' arguments.
   ''' </summary>
   Private Sub myMap_OnTileCacheProgress(ByVal tilesLeft As Integer)
      Try
         _tilesLeftToCache = tilesLeft
         Me.BeginInvoke(TileCacheProgressDelegate)
      Catch ex As Exception
      End Try
   End Sub

   Private Sub myMap_OnTileCacheComplete()
      Try
         Me.BeginInvoke(TileCacheCompleteDelegate)
      Catch ex As Exception
      End Try
   End Sub
#End Region
End Class
