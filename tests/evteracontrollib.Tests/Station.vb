Imports System.IO
Imports System.Reflection
Imports evtera.lib
Imports evtera.lib.Configuration
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' InTempFolders that also silences the alarm sound; Friend reads a designer field or a private
''' member of the part's own classes.
''' </summary>
Public MustInherit Class Station
    Inherits InTempFolders

    Protected Sub New()
        shared_user_settings.Fetch().PlayAlarmSound = False
    End Sub

    Protected Shared Function Friendly(Of T)(owner As Object, name As String) As T
        Const flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p = owner.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(owner), T)
        Dim type = owner.GetType()
        Do
            Dim f = type.GetField(name, flags)
            If f IsNot Nothing Then Return CType(f.GetValue(owner), T)
            type = type.BaseType
        Loop
    End Function

    ''' <summary>A string of the part's localisable resources.</summary>
    Protected Shared Function Text(key As String) As String
        Return New Resources.ResourceManager("evtera.control.lib.localisable", GetType(evtera.control.lib.Sound).Assembly).GetString(key)
    End Function

    ''' <summary>Calls a protected or private method, e.g. OnDoubleClick or a timer's Tick handler.</summary>
    Protected Shared Sub Invoke(owner As Object, name As String, ParamArray args As Object())
        Dim type = owner.GetType()
        Do
            Dim m = type.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then
                m.Invoke(owner, args)
                Return
            End If
            type = type.BaseType
        Loop
    End Sub
End Class
