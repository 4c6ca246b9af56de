' Holds a key and its Alt, Ctrl and Shift modifiers as one Windows Forms Keys value. Both
' constructors reduce their input to that single value, and every property reads it back by
' masking or flag tests. Equality and hashing use the combined value only, so the same combination
' built either way compares equal.
Imports System.Text

''' <summary>A hotkey and a combination of modifiers Keys.None, Keys.Alt, Keys.Ctrl, and/or Keys.Shift</summary>
Public Class HotkeyAndModifiers
    ''' <summary>The hotkey and modifiers all combined</summary>
    Private _combined As Windows.Forms.Keys
    Public ReadOnly Property Combined() As System.Windows.Forms.Keys
        Get
            Return _combined
        End Get
    End Property

    ''' <summary>Hot key after removing all modifiers</summary>
    Public ReadOnly Property KeyOnly() As System.Windows.Forms.Keys
        Get
            ' The modifier flags sit in bits apart from the key code, so masking them out leaves
            ' the bare key. For example, Ctrl+Shift+F1 gives F1.
            Return _combined And Not (System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift)
        End Get
    End Property

    ''' <summary>Derived from all combined modifiers: Alt=&amp;H1, Ctrl=&amp;H2, Shift=&amp;H4</summary>
    Public ReadOnly Property Modifiers() As Integer
        Get
            ' These bit values match the Win32 MOD_ALT, MOD_CONTROL and MOD_SHIFT flags. For
            ' example, Ctrl+Shift gives 2 Or 4 = 6.
            Dim m As Integer = 0
            If _combined.HasFlag(Windows.Forms.Keys.Alt) Then
                m = m Or &H1
            End If
            If _combined.HasFlag(Windows.Forms.Keys.Control) Then
                m = m Or &H2
            End If
            If _combined.HasFlag(Windows.Forms.Keys.Shift) Then
                m = m Or &H4
            End If
            Return m
        End Get
    End Property

    ''' <summary>Whether hot key is combined with ALT modifier</summary>
    Public ReadOnly Property Alt() As Boolean
        Get
            Return _combined.HasFlag(Windows.Forms.Keys.Alt)
        End Get
    End Property

    ''' <summary>Whether hot key is combined with CTRL modifier</summary>
    Public ReadOnly Property Ctrl() As Boolean
        Get
            Return _combined.HasFlag(Windows.Forms.Keys.Control)
        End Get
    End Property

    ''' <summary>Whether hot key is combined with SHIFT modifier</summary>
    Public ReadOnly Property Shift() As Boolean
        Get
            Return _combined.HasFlag(Windows.Forms.Keys.Shift)
        End Get
    End Property

#Region "ctor"
    Public Sub New(combined As System.Windows.Forms.Keys)
        _combined = combined
    End Sub

    Public Sub New(key As System.Windows.Forms.Keys, alt As Boolean, ctrl As Boolean, shift As Boolean)
        ' The modifiers are OR-ed into whatever key is passed in, so a key that already carries a
        ' modifier keeps it even when that argument is False.
        _combined = key
        If alt Then _combined = _combined Or System.Windows.Forms.Keys.Alt
        If ctrl Then _combined = _combined Or System.Windows.Forms.Keys.Control
        If shift Then _combined = _combined Or System.Windows.Forms.Keys.Shift
    End Sub
#End Region

#Region "Overridables"
    Public Overrides Function ToString() As String
        ' Modifiers are always written in the order Ctrl, Alt, Shift, whatever order they were set
        ' in. For example, Shift+Ctrl+F1 prints "Ctrl+Shift+F1".
        Dim c As New StringBuilder(50)
        If Ctrl Then c.Append("Ctrl")
        If Alt Then
            If c.Length > 0 Then c.Append("+")
            c.Append("Alt")
        End If
        If Shift Then
            If c.Length > 0 Then c.Append("+")
            c.Append("Shift")
        End If
        ' With no modifiers the output is only the key name. For example, Keys.None prints "None".
        If c.Length > 0 Then c.Append("+")
        c.Append(KeyOnly.ToString)
        Return c.ToString
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is HotkeyAndModifiers Then
            Dim o As HotkeyAndModifiers = CType(obj, HotkeyAndModifiers)
            Return o.Combined = Me.Combined
        Else
            ' For any other type this falls back to the base Equals.
            Return MyBase.Equals(obj)
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _combined.GetHashCode
    End Function

#End Region

End Class
