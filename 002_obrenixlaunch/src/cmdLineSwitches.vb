' Parses the launcher's command-line arguments into a wait-for process ID, a target filename, the
' remaining arguments and a help flag. Each shared From or FromCommandLine factory builds a new
' instance and runs Parse once, so an instance reflects one argument list. FromCommandLine drops
' the executable path before parsing. Parse throws ArgumentException for a non-numeric waitfor
' value or a missing filename, and ExpectedSyntax supplies the usage text shown with such errors.
Imports System.Collections.ObjectModel

Class cmdLineSwitches

    Private Const SWITCH_NAME_WAITFOR = "waitfor"
    Private Const SWITCH_NAME_HELP = "help"
    Private Const SWITCH_NAME_HELP_BRIEF = "?"

    Public Shared Function ExpectedSyntax() As String
        ' ON entry: nothing
        ' ON exit: returns a string showing the expected syntax

        Dim thisApp As String = IO.Path.GetFileName(Environment.GetCommandLineArgs()(0))

        ' Placeholder 0 is the line break, 1 the executable's file name and 2 to 4 the switch
        ' constants, so the usage text names the same switches Parse matches.
        Return String.Format("{1} [-{2}=pid] filename [args] [-{3}]{0}where:{0}-{2}=pid: PID of a process that should complete before launching{0}filename: filename to launch{0}args: arguments to pass when launching{0}-{3} (or -{4}): displays this message",
        vbCrLf, thisApp, SWITCH_NAME_WAITFOR, SWITCH_NAME_HELP, SWITCH_NAME_HELP_BRIEF)
    End Function


    Private _showSyntax As Boolean

    Private _fileName As String

    Private _arguments As New List(Of String)

    Private _waitFor As Integer = 0
    Public ReadOnly Property ShowSyntax As Boolean
        Get
            Return _showSyntax
        End Get
    End Property

    Public ReadOnly Property Filename As String
        Get
            Return _fileName
        End Get
    End Property


    Public ReadOnly Property Arguments As List(Of String)
        Get
            Return _arguments
        End Get
    End Property


    Public ReadOnly Property WaitFor As Integer
        Get
            Return _waitFor
        End Get
    End Property

    ''' <summary>
    ''' Scans left to right: a token starting with - or / whose name ends in a help or waitfor name
    ''' is consumed as a switch; any other token, including an unrecognised switch, becomes the
    ''' filename if none is set yet, otherwise an argument. For example, -waitfor=42 app.exe -x b
    ''' gives WaitFor 42, Filename app.exe and Arguments -x, b.
    ''' </summary>
    Private Sub Parse(args As String())
        _fileName = String.Empty
        _arguments.Clear()
        _waitFor = 0
        For i As Integer = 0 To args.Length - 1
            ' switches, if they exist will be of the format 
            ' -switchname=switchvalue
            ' everything else will be an argument 
            Dim tokens = args(i).Split("=")
            Dim switchName = tokens(0)
            Dim switchValue As String = Nothing
            If tokens.Length > 1 Then
                switchValue = tokens(1)
            End If
            If switchName.StartsWith("-"c) Or switchName.StartsWith("/"c) Then
                ' Because this checks how the name ends, -help, /help, -? and /? all set the flag,
                ' and the loop still consumes the later tokens.
                If switchName.EndsWith(SWITCH_NAME_HELP_BRIEF) OrElse switchName.EndsWith(SWITCH_NAME_HELP) Then
                    _showSyntax = True
                    Continue For
                End If

                If switchName.EndsWith(SWITCH_NAME_WAITFOR) Then
                    ' With no value, switchValue is Nothing and TryParse rejects it, so -waitfor
                    ' alone throws here inside the loop, even when a help switch is also present.
                    If Not Int32.TryParse(switchValue, _waitFor) Then
                        Throw New ArgumentException(String.Format("{0}, if specified, must be numeric", SWITCH_NAME_WAITFOR))
                    End If
                    Continue For
                End If
            End If
            If String.IsNullOrEmpty(_fileName) Then
                _fileName = args(i)
            Else
                _arguments.Add(args(i))
            End If
        Next

        ' This return lets -? with no filename succeed instead of reaching the throw below.
        If _showSyntax Then Return ' if we have to show the syntax no point carrying on

        If String.IsNullOrEmpty(_fileName) Then
            Throw New ArgumentException("filename is required ")
        End If
    End Sub

    Public Shared Function From(args As String()) As cmdLineSwitches
        If args Is Nothing Then Throw New ArgumentNullException(NameOf(args))
        Dim o As New cmdLineSwitches
        o.Parse(args)
        Return o
    End Function

    Public Shared Function From(args As ReadOnlyCollection(Of String)) As cmdLineSwitches
        If args Is Nothing Then Throw New ArgumentNullException(NameOf(args))
        Dim vals(0 To args.Count - 1) As String
        args.CopyTo(vals, 0)
        Dim o As New cmdLineSwitches
        o.Parse(vals)
        Return o
    End Function

    Public Shared Function FromCommandLine() As cmdLineSwitches


        ' Index 0 is the program itself, so it is skipped; with no user arguments numArgs is 0,
        ' vals is empty and Parse throws for the missing filename.
        Dim numArgs As Integer = Environment.GetCommandLineArgs().Length - 1
        Dim vals(0 To numArgs - 1) As String
        Array.Copy(Environment.GetCommandLineArgs, 1, vals, 0, numArgs)
        Return From(vals)
    End Function

End Class
