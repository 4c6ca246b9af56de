Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports evtera.control.lib
Imports evtera.lib
Imports GMap.NET.WindowsForms
Imports Microsoft.SqlServer.Types
Imports Xunit

''' <summary>
''' Inheriting Station gives the Friendly and Invoke helpers, which reach the map's private control
''' and overlay and its protected mouse handlers.
''' </summary>
Public Class MapFormTests
    Inherits Station

    <Fact>
    Public Sub DraggingAMarkerReportsItsNewPositionOnlyWhenAllowed()
        Using map As New MapForm
            ' MyLocation puts one marker at the Office position, and that is the marker read as
            ' Markers(0).
            map.MyLocation("Office", GeoCoding.LatAndLongAndZToSQLGeography(51.5, -0.12, 0), PhysicalAddress.Parse("02-00-00-00-00-01"), New SecurityIdentifier("S-1-5-21-1-2-3-1001"))
            map.Show()
            Dim control = Friendly(Of GMapControl)(map, "myMap"), marker = Friendly(Of GMapOverlay)(map, "_overlay").Markers(0)
            Dim moved As New List(Of SqlGeography)
            AddHandler map.MarkerPositionMoved, Sub(sender, e) moved.Add(e.Position)
            ' The drag hovers the marker, presses the left button, moves 30 pixels right and
            ' releases there.
            Dim drag = Sub()
                           Dim at = control.FromLatLngToLocal(marker.Position)
                           Invoke(control, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, at.X, at.Y, 0))
                           Invoke(control, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0))
                           Invoke(control, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, at.X + 30, at.Y, 0))
                           Invoke(control, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, at.X + 30, at.Y, 0))
                       End Sub

            drag()
            ' Repositioning is off by default, so the drag reports nothing and the marker keeps
            ' its longitude.
            Assert.Empty(moved)
            Assert.Equal(-0.12, marker.Position.Lng, 6)

            map.AllowMarkerRepositioning = True
            drag()
            ' A horizontal drag 30 pixels right moves the longitude east of -0.12 but not past 0,
            ' and the latitude stays at 51.5 to four places.
            Assert.InRange(CDbl(moved.Single().Long), -0.1199, 0)
            Assert.Equal(51.5, CDbl(moved.Single().Lat), 4)
        End Using
    End Sub
End Class
