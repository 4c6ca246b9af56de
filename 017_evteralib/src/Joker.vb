' Models a time window that starts when it is played and lasts for a set duration, with checks for
' whether it is active now and whether one window supersedes another. Instances come only from the
' shared factories: Play starts one now, Zero builds an unplayed one, and the parsers read one of
' two text forms. The absolute form is saved to a per-user file. The relative form is for sending
' to another process, whose clock is used to rebuild the start. Both forms write "Z" for an
' unplayed joker.
Option Explicit On
Option Strict On


Imports System.IO.File
Imports System.IO.Path
Imports System.Globalization.CultureInfo

''' <summary>Holds a time instance when it shall expire</summary>
Public Class Joker

    ''' <summary>
    ''' DateTime.MinValue, which is also Visual Basic's Nothing for DateTime, marks a joker that was
    ''' never played. Zero and the private constructor both leave it at that value.
    ''' </summary>
    Private _whenPlayed As DateTime
    Private _duration As TimeSpan

  Public ReadOnly Property WhenPlayed() As DateTime
    Get
      Return _whenPlayed
    End Get
  End Property

  Public ReadOnly Property Duration() As TimeSpan
    Get
      Return _duration
    End Get
  End Property

  ''' <summary>
  ''' Returns DateTime.MinValue when unplayed. Otherwise it returns start plus duration; for
  ''' example, played at 10:00 for 30 minutes gives 10:30.
  ''' </summary>
  Public ReadOnly Property Expiry() As DateTime
    Get
      If _whenPlayed = Nothing Then
        Return Nothing
      Else
        Return _whenPlayed.Add(_duration)
      End If
    End Get
  End Property

  ''' <summary>
  ''' Both bounds are inclusive and are checked against the local clock, matching Play, which
  ''' records DateTime.Now.
  ''' </summary>
  Public ReadOnly Property InPlay() As Boolean
    Get
      If _whenPlayed = Nothing Then
        Return False
      Else
        With Now
          Return .CompareTo(_whenPlayed) >= 0 AndAlso .CompareTo(Expiry) <= 0
        End With
      End If
    End Get
  End Property

  Public Overrides Function Equals(obj As Object) As Boolean
    If Object.ReferenceEquals(Me, obj) Then
      Return True
    Else
      Dim other As Joker = TryCast(obj, Joker)
      If other Is Nothing Then
        Return False
      Else
        Return _
          WhenPlayed = other.WhenPlayed _
          AndAlso Duration = other.Duration
      End If
    End If
  End Function

  ''' <summary>
  ''' Hashes the same two fields that Equals compares, so equal jokers get equal hash codes.
  ''' </summary>
  Public Overrides Function GetHashCode() As Integer
    Return _whenPlayed.GetHashCode Xor _duration.GetHashCode
  End Function

    ''' <summary>Returns true, if the joker is InPlay and has not been trumped</summary>
    Public Function Trumps(other As Joker) As Boolean
        ' Does not check whether other is in play; starting later than other is enough. Any joker
        ' in play beats an unplayed other, whose start is MinValue.
        If InPlay AndAlso (other Is Nothing OrElse WhenPlayed > other.WhenPlayed) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>Returns true if other joker is InPlay and was played later</summary>
    Public Function TrumpedBy(other As Joker) As Boolean
        If other Is Nothing Then Return False
        If other.InPlay AndAlso other.WhenPlayed > WhenPlayed Then Return True Else Return False
    End Function

    Private Const StringDateFormat As String = "yyyyMMddHHmmss"

  Private Sub New()
  End Sub

    Public Shared Function Play(duration As TimeSpan) As Joker
        Return New Joker() With {._WhenPlayed = DateTime.Now, ._Duration = duration}
    End Function

    Public Shared Function Zero() As Joker
        Return New Joker() With {._WhenPlayed = DateTime.MinValue, ._Duration = TimeSpan.Zero}
    End Function

    ''' <summary>String representation for persistence</summary>
    Public Overrides Function ToString() As String
        ' Only whole seconds are written. A start at 10:15:30.750 therefore reads back as
        ' 10:15:30, and the restored joker no longer Equals the original.
        If _whenPlayed = DateTime.MinValue Then
            Return "Z"
        Else
            Dim parts() As String = {
                "A",
                _whenPlayed.ToString(StringDateFormat, InvariantCulture),
                _duration.TotalSeconds.ToString(InvariantCulture)
            }
            Return String.Join("+", parts)
        End If
    End Function

    ''' <summary>Create instance from string representation</summary>
    Public Shared Function FromString(s As String) As Joker
        If String.IsNullOrEmpty(s) Then Throw New ArgumentNullException(NameOf(s))
        If s = "Z" Then Return Zero()
        ' Only the first three parts are read and any extra parts are ignored. Part 0 only needs
        ' to start with "A".
        Dim _parts() As String = s.Split("+"c)
        If _parts.Length < 3 Then Throw New FormatException("Expected 3 parts separated by +")
        If Not _parts(0).StartsWith("A") Then Throw New FormatException("Expected 1st part='A'")
        Dim res As New Joker
        res._whenPlayed = DateTime.ParseExact(_parts(1), StringDateFormat, InvariantCulture)
        res._duration = TimeSpan.FromSeconds(Double.Parse(_parts(2), InvariantCulture))
        Return res
    End Function

    ''' <summary>String representation relative to now for communication</summary>
    Public Function ToRelativeString() As String
        If _whenPlayed = DateTime.MinValue Then
            Return "Z"
        Else
            ' Sends how long ago the joker was played instead of the clock time, so another
            ' process can rebuild the start on its own clock. For example, a joker played 5 s ago
            ' for 60 s gives about "R+5000+60".
            Dim dt As TimeSpan = DateTime.Now.Subtract(_whenPlayed)
            Dim parts() As String = {
                "R",
                dt.TotalMilliseconds.ToString(InvariantCulture),
                _duration.TotalSeconds.ToString(InvariantCulture)
        }
            Return String.Join("+", parts)
        End If
    End Function

    ''' <summary>Create instance from string representation relative to now</summary>
    Public Shared Function FromRelativeString(s As String) As Joker
        If String.IsNullOrEmpty(s) Then Throw New ArgumentNullException(NameOf(s))
        If s = "Z" Then Return Zero()
        Dim _parts() As String = s.Split("+"c)
        If _parts.Length < 3 Then Throw New FormatException("Expected 3 parts separated by +")
        If Not _parts(0).StartsWith("R") Then Throw New FormatException("Expected 1st part='R'")
        Dim res As New Joker
        Dim dt As TimeSpan = TimeSpan.FromMilliseconds(Double.Parse(_parts(1), InvariantCulture))
        ' The start becomes the receiver's Now minus the elapsed time, so time spent in transit
        ' moves it slightly later.
        res._whenPlayed = DateTime.Now.Subtract(dt)
        res._duration = TimeSpan.FromSeconds(Double.Parse(_parts(2), InvariantCulture))
        Return res
    End Function

    ''' <summary>
    ''' Errors from reading or parsing the file are passed on to the caller.
    ''' </summary>
    Private Sub Load()
        Dim r As Joker = FromString(ReadAllText(FullPath()))
        _whenPlayed = r.WhenPlayed
        _duration = r.Duration
    End Sub

    Public Sub Save()
        ' Always writes the absolute form, which Load reads back through FromString.
        WriteAllText(FullPath(), ToString())
    End Sub

    ''' <summary>Returns the path to the settings file for the currently logged-on user</summary>
    Public Shared Function FullPath() As String
        Return Combine(MyFolders.ApplicationData(), "joker.dat")
    End Function

    ''' <summary>Read from saved settings or returns default</summary>
    Public Shared Function FromFile() As Joker
        Dim res As New Joker
        ' Without a saved file the result is unplayed, the same state as Zero.
        If System.IO.File.Exists(FullPath()) Then res.Load()
        Return res
    End Function

End Class
