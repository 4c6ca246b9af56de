' Runs a console tool that registers with a local alert service over inter-process messaging, then
' takes one command from the program's arguments or many from an interactive prompt. HandleCommand
' sends each command to a Do routine, which usually sends one request through _IPMClient and
' prints the reply. Most routines do nothing until DoInstanceStart has set _IPMClient. Registering
' also opens _IPMServer, whose incoming raise, attend and over messages update the shared
' _emergencies list and print coloured notices. Raising an emergency creates a local record and an
' Escalator, stored in _escalators by emergency ID, which sends the raise message and is stopped
' by a later attendance or over message for that ID.
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports evtera.lib
Imports evtera.lib.IPM
Imports evtera.control.lib
Imports obrenix.lib

Module Main
    ''' <summary>
    ''' Separator passed to PersonAndPlace when a person and a place are joined into one
    ''' description.
    ''' </summary>
    Private Const AtSymbol As String = "@"

    ''' <summary>
    ''' Nothing means this instance is not registered. Every Do routine except DoSetMode's sibling
    ''' helpers, DoMakeDumpFile and DoInstanceStart checks this first and refuses to act while it is
    ''' Nothing.
    ''' </summary>
    Private _IPMClient As IPM.IPMClient
    ''' <summary>
    ''' Created only after the service has answered InstanceStart. Disposed and cleared again by
    ''' DoInstanceEnd.
    ''' </summary>
    Private _IPMServer As IPM.IPMServer
    ''' <summary>
    ''' Commands are split on single spaces only. Runs of spaces produce no empty tokens, because
    ''' the split uses RemoveEmptyEntries.
    ''' </summary>
    Private ReadOnly CommandLineSepChars As Char() = New Char() {" "c}
    Private ReadOnly _locationController As New LocationController(True)
    Private _myUserName As String = Environment.UserName
    ''' <summary>
    ''' Stays None until an AckInstanceStart supplies the station ID. It is reset to None on
    ''' deregistration, so comparisons against it match nothing while unregistered.
    ''' </summary>
    Private _stationId As PhysicalAddress = PhysicalAddress.None
    ''' <summary>
    ''' Starts in the ForReal classification. DoSetMode replaces the whole controller with one built
    ''' from the service's acknowledgement.
    ''' </summary>
    Private _myMode As New ModeController(evtera.lib.Misc.Classifications.ForReal) With {.TestModeDuration = TimeSpan.FromMinutes(1)}
    ''' <summary>
    ''' Holds raised, received and finished emergencies in insertion order. The "#" shown by "list
    ''' emergencies" is the 1-based position here, and attend and over use that same number to pick
    ''' an entry.
    ''' </summary>
    Private ReadOnly _emergencies As New EmergencyList
    ''' <summary>
    ''' One escalator per emergency raised here, keyed by emergency ID. Entries are added in
    ''' DoRaiseEmergency and removed when the escalator finishes or when the emergency is ended
    ''' locally.
    ''' </summary>
    Private ReadOnly _escalators As New Dictionary(Of Guid, Escalator)()

#Region "SHOW"
    Private Sub Show(s As String)
        Console.Write(s)
    End Sub

    ''' <summary>
    ''' Forwards to Console.Write's composite-format overload, so "{0}"-style placeholders are
    ''' filled from params.
    ''' </summary>
    Private Sub Show(s As String, ParamArray params() As Object)
        Console.Write(s, params)
    End Sub

    Private Sub Show(s As String, param0 As Object)
        Console.Write(s, param0)
    End Sub

    Private Sub ShowLine()
        Console.WriteLine()
    End Sub

    Private Sub ShowLine(s As String)
        Show(s)
        Console.WriteLine()
    End Sub

    ''' <summary>
    ''' Passes the array on as the ParamArray, so callers can hand over a prebuilt Object array such
    ''' as {name, id, groupName}.
    ''' </summary>
    Private Sub ShowLine(s As String, ParamArray params() As Object)
        Show(s, params)
        Console.WriteLine()
    End Sub

    Private Sub ShowLine(s As String, param0 As Object)
        Show(s, param0)
        Console.WriteLine()
    End Sub

    ''' <summary>
    ''' A Nothing exception prints nothing at all, not even a blank line.
    ''' </summary>
    Private Sub ShowLine(ex As Exception)
        If ex Is Nothing Then
            Return
        End If

        ShowLine(ex.Message)
    End Sub

    ''' <summary>
    ''' The previous colours are captured first and restored in Finally, so a failure while writing
    ''' never leaves the console in the alert colours.
    ''' </summary>
    Private Sub ShowLineWithColour(s As String, fg As ConsoleColor, bg As ConsoleColor)
        Dim prev_fg = Console.ForegroundColor
        Dim prev_bg = Console.BackgroundColor

        Try
            Console.ForegroundColor = fg
            Console.BackgroundColor = bg
            ' Starts the coloured block on a fresh row, for example when the "beldavel> " prompt
            ' has already been written on the current line.
            If Console.CursorLeft <> 0 Then
                Console.WriteLine()
            End If
            ' Pads to a whole number of buffer widths so the background colour fills every row the
            ' text touches. With BufferWidth 80, a 100-character line pads to 160. An exact 80
            ' also pads to 160, which adds one blank coloured row.
            ' Output redirected to a file or pipe has no buffer width (0): the line is left as it is.
            ShowLine(If(Console.BufferWidth = 0, s, s.PadRight(Console.BufferWidth * ((s.Length \ Console.BufferWidth) + 1))))
        Finally
            Console.ForegroundColor = prev_fg
            Console.BackgroundColor = prev_bg
        End Try
    End Sub

    ''' <summary>
    ''' Every fixed-argument overload below boxes its arguments into an array and ends up here. The
    ''' formatting is done once with String.Format, and the finished text is then padded and
    ''' coloured.
    ''' </summary>
    Private Sub ShowLineWithColour(s As String, fg As ConsoleColor, bg As ConsoleColor, ParamArray params() As Object)
        ShowLineWithColour(String.Format(s, params), fg, bg)
    End Sub

    Private Sub ShowLineWithColour(s As String, fg As ConsoleColor, bg As ConsoleColor, param0 As Object)
        ShowLineWithColour(s, fg, bg, {param0})
    End Sub

    Private Sub ShowLineWithColour(s As String, fg As ConsoleColor, bg As ConsoleColor, param0 As Object, param1 As Object)
        ShowLineWithColour(s, fg, bg, {param0, param1})
    End Sub

    Private Sub ShowLineWithColour(s As String, fg As ConsoleColor, bg As ConsoleColor, param0 As Object, param1 As Object, param2 As Object)
        ShowLineWithColour(s, fg, bg, {param0, param1, param2})
    End Sub
#End Region

    ''' <summary>
    ''' Shortens value to at most maxLen characters and marks any cut with "..". For example, value
    ''' "abcdefghijkl" with maxLen 10 becomes "abcdefgh..". A maxLen below 2 throws because there
    ''' would be no room for the marker. Nothing is returned unchanged.
    ''' </summary>
    Private Function FitToWidth(value As String, maxLen As UInteger) As String
        If maxLen < 2 Then
            Throw New ArgumentException("Too small", "maxLen")
        End If

        If value Is Nothing Then
            Return Nothing
        End If

        If value.Length <= maxLen Then
            Return value
        Else
            Return Left(value, CInt(maxLen) - 2) + ".."
        End If
    End Function

    ''' <summary>
    ''' Prints a red notice in the form "id: ASSISTANCE REQUIRED: person-at-place. Category in
    ''' progress". An emergency with no category name shows "[UNCATEGORISED]".
    ''' </summary>
    Private Sub ShowEmergency(e As Emergency)
        With e
            Dim EmergencyName = .CategoryName
            If String.IsNullOrEmpty(EmergencyName) Then
                EmergencyName = "[UNCATEGORISED]"
            End If

            Dim PersonAndPlace As String = New PersonAndPlace(.Platform, .AtLocationName, .Username, AtSymbol).Description()

            ShowLineWithColour(
                        "{0}: ASSISTANCE REQUIRED: {2}. {1} in progress",
                        ConsoleColor.Red,
                        ConsoleColor.Black,
                        CType(e.ShortId, Object),
                        CType(EmergencyName, Object),
                        CType(PersonAndPlace, Object))
        End With
    End Sub

    ''' <summary>
    ''' Prints a green line naming the helper and the raiser, each built as a person-and-place
    ''' description. The helper's details come from the attendance message, not from the emergency
    ''' record.
    ''' </summary>
    Private Sub ShowAttendee(e As Emergency, helpersPlatform As evtera.lib.Misc.Platforms, helpersLocationName As String, helpersName As String)
        With e
            Dim raiserDescription = New PersonAndPlace(e.Platform, e.AtLocationName, e.Username, AtSymbol).Description()
            Dim helperDescription = New PersonAndPlace(helpersPlatform, helpersLocationName, helpersName, AtSymbol).Description()
            Dim categoryName = .CategoryName
            If String.IsNullOrEmpty(categoryName) Then
                categoryName = "[UNCATEGORISED]"
            End If

            ' The String array is cast to Object() so that it binds to the ParamArray overload and
            ' fills placeholders {0} to {3}.
            ShowLineWithColour(
                        "{0}: {1} is attending {2} raised by {3}",
                        ConsoleColor.Green,
                        ConsoleColor.Black, CType(
                            New String() {e.ShortId, helperDescription, categoryName, raiserDescription},
                            Object()))
        End With
    End Sub

    ''' <summary>
    ''' The placeholder order differs from ShowEmergency. Here {1} is the person and place and {2}
    ''' is the category.
    ''' </summary>
    Private Sub ShowEmergencyOver(e As Emergency)
        With e
            Dim EmergencyName = .CategoryName
            If String.IsNullOrEmpty(EmergencyName) Then
                EmergencyName = "[UNCATEGORISED]"
            End If

            Dim PersonAndPlace = New PersonAndPlace(e.Platform, e.AtLocationName, e.Username, AtSymbol).Description()

            ShowLineWithColour(
                  "{0}: ASSISTANCE NO LONGER REQUIRED: {1}. {2} is over",
                  ConsoleColor.Yellow,
                  ConsoleColor.Black,
                  CType(e.ShortId, Object),
                  CType(PersonAndPlace, Object),
                  CType(EmergencyName, Object))
        End With
    End Sub

    ''' <summary>
    ''' Returns whole seconds since the last keyboard or mouse input. The value is the difference
    ''' between Environment.TickCount and the input tick. For example, 125000 − 120300 = 4700 ms,
    ''' which becomes 5 s. If the call fails, or the difference is not positive, the result is 0.
    ''' </summary>
    Public Function GetLastInputTime() As Integer
        Dim idleTime As Integer, plii As WinAPI.LASTINPUTINFO = Nothing
        idleTime = 0
        ' cbSize is set to the structure size before the call, as GetLastInputInfo requires.
        plii.cbSize = Marshal.SizeOf(plii)
        plii.dwTime = 0

        If WinAPI.GetLastInputInfo(plii) Then
            idleTime = Environment.TickCount - plii.dwTime
        End If

        If idleTime > 0 Then
            ' CInt rounds to the nearest whole number, with halves going to the even value. So
            ' 2500 ms gives 2 and 3500 ms gives 4.
            idleTime = CInt(idleTime / 1000.0) 'Leave as seconds
        Else
            idleTime = 0
        End If

        Return idleTime
    End Function

    Private Function AboutMsg() As String
        Return "Example Alert Command Line Interface" & vbCrLf & "Copyright Example Alert (http://www.alert.example)" & vbCrLf & "CLR: " & Environment.Version.ToString() + vbCrLf & "Version: " & VersionInfo.MyFileVersion.ToString()
    End Function

    Private Function HelpMsg() As String
        Return "QUIT (or EXIT): Ends program" & vbCrLf & "? (or HELP) displays command line help" & vbCrLf & "emergency [category]" & vbCrLf & "emergencyover n" & vbCrLf & "attend n" & vbCrLf & "start" & vbCrLf & "end" & vbCrLf & "lastuseractivity" & vbCrLf & "list types|emergencies|colleagues|*" & vbCrLf & "mode FR|JT" & vbCrLf & "refresh site|licence|*" & vbCrLf & "setlocationname xxx" & vbCrLf & "setusername uuuu"
    End Function

    ''' <summary>
    ''' Updates the controller first, so the group ID and name printed next reflect the new
    ''' location. The raisable alert types are then listed again, because that list depends on the
    ''' location and group.
    ''' </summary>
    Private Sub LocationChanged(newLocationName As String, newGroupId As Integer)
        _locationController.ChangeLocationAndGroup(newLocationName, newGroupId)
        ShowLine()

        ' The group ID equals the default group's ID when the location has no group of its own. In
        ' that case the requested name is printed and the default group is reported.
        If _locationController.GroupId = Configuration.group.Default.Id Then
            ShowLine("Location {0} does not belong to a specific group.  Defaulting to group {1} ({2})", {newLocationName, _locationController.GroupId, _locationController.GroupName})
        Else
            ShowLine("Location {0} is in group {1} ({2})", {_locationController.LocationName, _locationController.GroupId, _locationController.GroupName})
        End If
        ShowLine()

        ListAlertTypes()
    End Sub

    ''' <summary>
    ''' Prints the alerts this location may raise, or a yellow notice if it may only receive them.
    ''' Each column is cut with FitToWidth to the width in the format string, so rows stay aligned.
    ''' </summary>
    Private Sub ListAlertTypes()
        ShowLine("RAISABLE ALERT TYPES")

        If _locationController.IsReceiveOnly Then
            ShowLineWithColour("Location can only receive alerts", ConsoleColor.Yellow, ConsoleColor.Black)
        Else
            ShowLine("{0,-5} {1,-30} {2,-20} {3,-5} {4,-50}", "Seq", "Key", "Display", "Resp?", "Escalation")
            ShowLine("───── ────────────────────────────── ──────────────────── ───── ──────────────────────────────────────────────────")

            For Each i As Configuration.custom_alert In _locationController.CustomAlertsICanRaise.ArraySequencedForDisplay()
                ' Alerts with no stated sequence show "?" in place of the number. The escalation
                ' column is the single-line form of the escalation levels for that alert at this
                ' location.
                ShowLine("{0,-5} {1,-30} {2,-20} {3,-5} {4,-50}", If(i.IsSequenceStated, CType(i.Sequence, Object), "?"), FitToWidth(i.Key, 30), FitToWidth(i.DisplayName, 20), If(i.CanRespondTo, "Yes", "No"), FitToWidth(_locationController.EscalationLevelsFor(i).ToAlgorithmStringSingleLine, 50))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Asks the service for the colleague list and prints two lines per colleague: the summary row,
    ''' and the station and session IDs beneath it. Any other reply type is printed as text.
    ''' </summary>
    Private Sub ListColleagues()
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        Dim response = _IPMClient.Send(Message.GetColleagueList.Prepare)

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        ElseIf TypeOf response Is Message.AckGetColleagueList Then
            ShowLine("COLLEAGUES")
            With CType(response, Message.AckGetColleagueList)
                If .Colleagues.Count = 0 Then
                    ShowLine("No colleagues :-(")
                    Return
                End If

                Dim ix As Integer = 0
                ShowLine("{0,-3} {1,-15} {2,-4} {3,-15} {4,-8}", "#", "Location", "GID", "Group", "Last Ac")
                For Each c In .Colleagues
                    ix += 1

                    Dim gName As String

                    With Configuration.site_settings.Fetch
                        ' Group names come from site settings. An ID missing there falls back to
                        ' the default group's name when it matches the default ID, and to
                        ' "[UNKNOWN]" otherwise.
                        If .Groups.ContainsKey(c.GroupId) Then
                            gName = .Groups(c.GroupId).Name
                        Else
                            If c.GroupId = Configuration.group.Default.Id Then
                                gName = Configuration.group.Default.Name
                            Else
                                gName = "[UNKNOWN]"
                            End If
                        End If
                    End With

                    Dim durLastAc = TimeSpan.FromSeconds(c.SecsSinceLastActivity)

                    ' The time since last activity prints as a TimeSpan, so 3725 seconds shows
                    ' "01:02:05". Anything over 365 days prints as ">1 YR".
                    ShowLine("{0,-3} {1,-15} {2,-4} {3,-15} {4,-8}", ix, IIf(String.IsNullOrEmpty(c.LocationName), "[EMPTY]", c.LocationName), c.GroupId, gName, If(durLastAc.TotalDays > 365, ">1 YR", durLastAc.ToString))
                    ShowLine("└── Stn: {0}, SID: {1}", c.StationId.ToString, c.LogonSessionId.ToString)
                Next
            End With
        Else
            ShowLine(response.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Prints one coloured row per emergency held here. The header is printed even when the list is
    ''' empty.
    ''' </summary>
    Private Sub ListEmergencies()
        ShowLine("RECENT EMERGENCIES")

        ShowLine("{0,-2} {1,-6} {2,-2} {3,-12} {4,-21} {5,-28} {6,-23} {7,-4}", "#", "GUID", "Cl", "Station ID", "SID", "Scene", "Category", "Stat")
        ShowLine("── ────── ── ──────────── ───────────────────── ──────────────────────────── ─────────────────────── ────")

        If _emergencies.Count = 0 Then
            ShowLine("No emergencies :-)")
            Return
        Else
            Dim ix As Integer = 0

            For Each e In _emergencies
                ix += 1

                Dim raisedOnThisStation = e.RaisedAtStationId.Equals(_stationId)
                ' "[LOCAL]" appears only when both the station and the current logon session
                ' match. Otherwise the raiser's session ID is shown, or "[UNKNOWN]" if it has
                ' none.
                Dim isAttendingThisInstance = raisedOnThisStation AndAlso e.RaisedBySessionId = obrenix.lib.LogonSessionSID.Current
                Dim SIDName = "[UNKNOWN]"

                If isAttendingThisInstance Then
                    SIDName = "[LOCAL]"
                ElseIf e.RaisedBySessionId IsNot Nothing Then
                    SIDName = e.RaisedBySessionId.ToString
                End If

                Dim EmergencyName = e.CategoryName
                If String.IsNullOrEmpty(EmergencyName) Then
                    EmergencyName = "[UNCATEGORISED]"
                End If

                Dim PersonAndPlace As String = New PersonAndPlace(e.Platform, e.AtLocationName, e.Username, AtSymbol).Description()

                Dim Status As String
                Dim Colour As ConsoleColor = ConsoleColor.White

                ' Status and colour follow from the state. A finished emergency shows "Over" in
                ' yellow. An active one with attendees shows "A" plus the count in green, for
                ' example "A2". An active one without attendees shows "!" in red.
                If Not e.Active Then
                    Status = "Over"
                    Colour = ConsoleColor.Yellow
                ElseIf e.Attendees.Count > 0 Then
                    Status = "A" & e.Attendees.Count.ToString
                    Colour = ConsoleColor.Green
                Else
                    Status = "!"
                    Colour = ConsoleColor.Red
                End If

                ShowLineWithColour("{0,-2} {1,-6} {2,-2} {3,-12} {4,-21} {5,-28} {6,-23} {7,-4}", Colour, ConsoleColor.Black, ix, e.ShortId, "--", If(raisedOnThisStation, "[LOCAL]", e.RaisedAtStationId.ToString), FitToWidth(SIDName, 21), FitToWidth(PersonAndPlace, 28), FitToWidth(EmergencyName, 23), Status)
            Next
        End If

    End Sub

    Private Sub ChangeMode(newMode As ModeController)
        _myMode = newMode
        ListMode()
    End Sub

    Private Sub ListMode()
        ShowLine("Mode: {0}", _myMode.ToString)
    End Sub

    ''' <summary>
    ''' Handles an attendance notice from the service. Any escalator for that ID is told first so it
    ''' stops re-raising. The attendee is then recorded against the matching emergencies. The reply
    ''' is always a success acknowledgement.
    ''' </summary>
    Private Function HandleIPMAttendingEmergency(msgIn As Message.AttendingEmergency) As IInterProcessMessage
        If _escalators.ContainsKey(msgIn.ID) Then
            'shut down an escalator if it is still going
            _escalators(msgIn.ID).ResponseReceived(msgIn)
        End If

        'Find any emergency that matches by ID
        'find any emergency that matches by location name
        Dim matchedEmergencies As EmergencyList

        ' A legacy button carries no usable ID, so it matches by location name. It can therefore
        ' match and mark several emergencies at once.
        If msgIn.FromLegacyButton Then
            matchedEmergencies = _emergencies.SameLocation(msgIn.RaisedByLocationName)
            'can match two!
        Else
            Dim e = _emergencies.Find(msgIn.ID)
            ' An attendance for an emergency not yet seen creates a record and announces it, so
            ' the attendee has something to attach to.
            If e Is Nothing Then
                e = Emergency.FromIPM(msgIn)
                _emergencies.Add(e)
                ShowEmergency(e)
            End If
            matchedEmergencies = New EmergencyList From {e}
        End If

        For Each e As Emergency In matchedEmergencies
            ' The attendee is announced only when AddAttendee returns True. Attendances from this
            ' same station, session and location are skipped, because DoAttendEmergency has
            ' already printed the service's reply.
            If e.AddAttendee(msgIn) Then
                'it wasn't me -- if it's me I've already displayed a message
                If Not (msgIn.ResponseFromStationId.Equals(_stationId) AndAlso msgIn.ResponseFromSessionSID = MySession.SID AndAlso LocationName.AreSame(msgIn.ResponseFromLocationName, _locationController.LocationName)) Then
                    ShowAttendee(e, msgIn.ResponseFromPlatform, msgIn.ResponseFromLocationName, msgIn.ResponseFromUserName)
                End If
            End If
        Next

        Return Message.Ack.PrepareSuccess
    End Function

    ''' <summary>
    ''' Records each raise once by ID. Repeats from an escalator therefore update nothing and add no
    ''' duplicate rows.
    ''' </summary>
    Private Function HandleIPMRaiseEmergency(msgIn As Message.RaiseEmergency) As IInterProcessMessage
        Dim e As Emergency

        If _emergencies.Contains(msgIn.ID) Then
            e = _emergencies.Find(msgIn.ID)
        Else
            e = Emergency.FromIPM(msgIn)
            _emergencies.Add(e)
        End If

        ' Emergencies raised at this instance's own location are recorded but not announced.
        ' Others are shown only when aimed at this instance's group.
        If e.SameLocation(_locationController.LocationName) Then
            Return Message.Ack.PrepareSuccess
        End If

        If e.AimedAtGroup(_locationController.GroupId) Then
            ShowEmergency(e)
        End If

        Return Message.Ack.PrepareSuccess
    End Function

    ''' <summary>
    ''' Only the first over message for an active emergency has any effect. AllClear marks it
    ''' finished, which ListEmergencies then shows as "Over". The record stays in the list, so the
    ''' numbering does not shift.
    ''' </summary>
    Private Function HandleIPMEmergencyOver(msgIn As Message.EmergencyOver) As IInterProcessMessage

        If _escalators.ContainsKey(msgIn.ID) Then
            'shut down an escalator if it is still going
            _escalators(msgIn.ID).ResponseReceived(msgIn)
        End If

        Dim theEmergency = _emergencies.Find(msgIn.ID)

        If theEmergency IsNot Nothing Then
            If theEmergency.Active Then
                theEmergency.AllClear()

                ' An emergency from the same location ends silently. Others print the over notice
                ' only if aimed at this group.
                If theEmergency.SameLocation(_locationController.LocationName) Then
                    Return Message.Ack.PrepareSuccess
                End If

                If theEmergency.AimedAtGroup(_locationController.GroupId) Then
                    ShowEmergencyOver(theEmergency)
                End If
            End If
        End If

        Return Message.Ack.PrepareSuccess
    End Function

    Private Sub InterProcessMessageError(sender As Object, e As InterProcessMessageErrorEventArgs)
        With e.Exception
            ShowLineWithColour("{0}: {1} ", ConsoleColor.Red, ConsoleColor.White, CType(.GetType.Name, Object), CType(.Message, Object))
            ShowLine(.StackTrace)
        End With
    End Sub

    ''' <summary>
    ''' Dispatches on the runtime type of the incoming message. For any other type, MsgOut is left
    ''' unset.
    ''' </summary>
    Private Sub InterProcessMessageReceived(sender As Object, e As InterProcessMessageReceivedEventArgs)
        Try
            Select Case True
                Case TypeOf e.MsgIn Is Message.AttendingEmergency
                    e.MsgOut = HandleIPMAttendingEmergency(DirectCast(e.MsgIn, Message.AttendingEmergency))

                Case TypeOf e.MsgIn Is Message.RaiseEmergency
                    e.MsgOut = HandleIPMRaiseEmergency(DirectCast(e.MsgIn, Message.RaiseEmergency))

                Case TypeOf e.MsgIn Is Message.EmergencyOver
                    e.MsgOut = HandleIPMEmergencyOver(DirectCast(e.MsgIn, Message.EmergencyOver))

                Case Else
            End Select
        Catch ex As Exception
            With ex
                ShowLineWithColour("{0}: {1} ", ConsoleColor.Red, ConsoleColor.White, CType(.GetType.Name, Object), CType(.Message, Object))
                ShowLine(.StackTrace)
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Tells the service this instance is attending the emergency numbered n in "list emergencies".
    ''' For example, "attend 2" picks _emergencies(1).
    ''' </summary>
    Private Sub DoAttendEmergency(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        If arguments.Length < 2 Then
            ShowLine("Syntax error.  Use DoAttendEmergency nnn")
            Return
        End If

        Dim n As Integer

        If Not Integer.TryParse(arguments(1), n) Then
            ShowLine("Syntax error.  Use DoAttendEmergency nnn")
            Return
        End If

        ' The number is 1-based, so anything from 1 to the list's count is accepted. Zero,
        ' negative numbers and numbers past the end are rejected.
        If n < 1 OrElse n > _emergencies.Count Then
            ShowLine("Syntax error.  Use DoAttendEmergency nnn")
            Return
        End If

        Dim e As Emergency = _emergencies(n - 1)

        ' The message carries the raiser's details, copied from the stored record, followed by
        ' this instance's station, session, location, user, telephone, SRID and position.
        Dim msg As Message.AttendingEmergency = Message.AttendingEmergency.Prepare(e.ID,
                                                                                   e.CategoryName,
                                                                                   e.RaisedAtStationId, e.RaisedBySessionId, e.AtLocationName, e.InGroupId, e.TargetGroups, e.Username, e.TelephoneNumber, e.SRID, e.Position,
                                                                                   _stationId,
                                                                                   MySession.SID,
                                                                                   _locationController.LocationName,
                                                                                   _myUserName,
                                                                                   _locationController.TelephoneNumber,
                                                                                   _locationController.SRID,
                                                                                   _locationController.Position,
                                                                                   e.Platform,
                                                                                   evtera.lib.Misc.Platforms.Windows,
                                                                                   False)

        Dim response = _IPMClient.Send(msg)

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Sequence is 0-based, so the first escalation step is reported as level 1.
    ''' </summary>
    Private Sub Escalator_OnEscalated(sender As Object, e As EscalatedEventArgs)
        ShowLineWithColour("{0}: {1} emergency.  Escalated to level {2}, group(s) {3}", ConsoleColor.Red, ConsoleColor.Black,
                           New String() {e.Emergency.ShortId, e.Emergency.CategoryName, (e.Sequence + 1).ToString, e.Level.TargetGroups.ToString})
    End Sub

    ''' <summary>
    ''' Called when an escalator stops on its own. Its entry is removed by emergency ID and the
    ''' escalator is then disposed.
    ''' </summary>
    Private Sub Escalator_OnFinished(sender As Object, e As EscalatorFinishedEventArgs)
        Dim finishedEscalator As Escalator = CType(sender, Escalator)
        _escalators.Remove(e.Emergency.ID)
        finishedEscalator.Dispose()
    End Sub

    ''' <summary>
    ''' Each send request from an escalator becomes a RaiseEmergency message built from that
    ''' escalator's emergency.
    ''' </summary>
    Private Sub Escalator_OnSend(sender As Object, e As EscalatorSendEventArgs)

        Dim msg As Message.RaiseEmergency = Message.RaiseEmergency.Prepare(e.Emergency)
        Dim response = _IPMClient.Send(msg)

    End Sub

    ''' <summary>
    ''' Raises an alert of the given category, or "customalert.default" if none is named. The raise
    ''' is not sent here directly: the escalator created below sends it through Escalator_OnSend.
    ''' </summary>
    Private Sub DoRaiseEmergency(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        Dim category As String = "customalert.default"

        If arguments.Length > 1 Then
            category = arguments(1)
        End If

        ' Three checks must all pass in order: the location must be known, it must be allowed to
        ' raise alerts, and the category must be among those it may raise.
        If Not _locationController.IsKnown Then
            ShowLine("Cannot raise an emergency until the location name is known")
            Return
        End If

        If _locationController.IsReceiveOnly Then
            ShowLine("{0} in group {1} is not permitted to raise emergencies", _locationController.LocationName, _locationController.GroupId)
            Return
        End If

        If Not _locationController.CustomAlertsICanRaise.ContainsKey(category) Then
            ShowLine("{0} cannot be raised by location {1} in group {2}", category, _locationController.LocationName, _locationController.GroupId)
            Return
        End If

        Dim alert As Configuration.custom_alert = _locationController.CustomAlertsICanRaise(category)

        Dim e As Emergency = Emergency.PrepareNew(Guid.NewGuid,
                                                  _locationController.LocationName,
                                                  _locationController.GroupId,
                                                  category,
                                                  _stationId,
                                                  MySession.SID,
                                                  Nothing,
                                                  _myUserName,
                                                  _locationController.SRID,
                                                  _locationController.Position,
                                                  _locationController.TelephoneNumber)

        ' Added locally before any message goes out, so it already has a list number and is found
        ' by ID when the service echoes the raise back.
        _emergencies.Add(e)

        Dim MyEscalator As New Escalator

        ' Handlers are attached before Trigger, so events raised from the first trigger are not
        ' missed.
        AddHandler MyEscalator.OnSend, AddressOf Escalator_OnSend
        AddHandler MyEscalator.OnEscalated, AddressOf Escalator_OnEscalated
        AddHandler MyEscalator.OnFinished, AddressOf Escalator_OnFinished

        Dim EL As Configuration.escalation_level_list = _locationController.EscalationLevelsFor(alert)
        ' Registered under the emergency ID before Trigger, so an attendance or over message for
        ' this ID can reach the escalator at once. The alert's SecsBeforeRepeating is passed to
        ' Trigger together with the escalation levels for this location.
        _escalators.Add(e.ID, MyEscalator)
        MyEscalator.Trigger(e, EL, alert.SecsBeforeRepeating)

    End Sub

    ''' <summary>
    ''' Ends the emergency numbered n in "list emergencies". The same 1-based range check as attend
    ''' applies.
    ''' </summary>
    Private Sub DoEmergencyOver(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        If arguments.Length < 2 Then
            ShowLine("Syntax error.  Use DoEmergencyOver nnn")
            Return
        End If

        Dim n As Integer

        If Not Integer.TryParse(arguments(1), n) Then
            ShowLine("Syntax error.  Use DoEmergencyOver nnn")
            Return
        End If

        If n < 1 OrElse n > _emergencies.Count Then
            ShowLine("Syntax error.  Use DoEmergencyOver nnn")
            Return
        End If

        Dim e As Emergency = _emergencies(n - 1)

        ' The local escalator is cancelled and dropped before the over message is sent, so it
        ' stops raising again.
        If _escalators.ContainsKey(e.ID) Then
            'shut down an escalator if it is still going
            Dim es As Escalator = _escalators(e.ID)
            es.Cancel()
            _escalators.Remove(e.ID)
        End If

        ' The over message is sent even if this instance did not raise the emergency.
        Dim msg As Message.EmergencyOver = Message.EmergencyOver.Prepare(e.ID, e.AtLocationName, False)
        Dim response = _IPMClient.Send(msg)

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Deregisters from the service. The local client, server and station ID are cleared even when
    ''' the service did not answer, so "start" can be tried again afterwards.
    ''' </summary>
    Private Sub DoInstanceEnd()
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        Dim response As IInterProcessMessage = _IPMClient.Send(Message.InstanceEnd.Prepare)

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)
            ShowLine("Deregistered from service")
        End If

        If Not _IPMServer Is Nothing Then
            _IPMServer.Dispose()
            _IPMServer = Nothing
        End If

        _IPMClient = Nothing
        _stationId = PhysicalAddress.None
    End Sub

    ''' <summary>
    ''' Registers with the service. _IPMClient is set only after some reply arrives, so a failed
    ''' attempt leaves this instance unregistered and "start" can be repeated.
    ''' </summary>
    Private Sub DoInstanceStart()
        If _IPMClient IsNot Nothing Then
            ShowLine("Already registered with service")
            Return
        End If

        ShowLine("My SID: " & MySession.SID.ToString)

        ' The connection timeout comes from site settings and is given in milliseconds.
        Dim ipmc As New IPM.IPMClient("Obrenix.EVTERA.IPM.0") With {.ConnectTimeout = Configuration.site_settings.Fetch.IPMConnectionTimeoutMSecs}
        Dim response = ipmc.Send(Message.InstanceStart.Prepare(True, _myUserName, evtera.lib.Misc.PresentationTypes.DevTool))

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)

            Dim msga = TryCast(response, Message.AckInstanceStart)
            If msga IsNot Nothing Then
                ' The station ID is stored before LocationChanged runs. A reply with no location
                ' name leaves the location as it was.
                _stationId = msga.StationId
                If Not String.IsNullOrEmpty(msga.LocationName) Then
                    LocationChanged(msga.LocationName, msga.GroupId)
                End If
            End If

            ShowLine("Registered with service")
            _IPMClient = ipmc

            ' The receiving server is opened only after registration succeeds. Its error and
            ' message events feed the handlers above.
            _IPMServer = New IPM.IPMServer(CStr(IPMHelper.IPM_PIPENAME_INTO_INSTANCE), 255)
            AddHandler _IPMServer.OnErrorEvent, AddressOf InterProcessMessageError
            AddHandler _IPMServer.OnMessageReceivedEvent, AddressOf InterProcessMessageReceived

        End If
    End Sub

    ''' <summary>
    ''' Reports to the service how many seconds have passed since the last user input, as measured
    ''' by GetLastInputTime.
    ''' </summary>
    Private Sub DoLastUserActivity()
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        Dim idleSecs As Integer = GetLastInputTime()
        Dim response = _IPMClient.Send(Message.LastUserActivity.Prepare(idleSecs))

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)
        End If
    End Sub

    ''' <summary>
    ''' With no argument, or "*", all three lists are printed. The identity line and the mode are
    ''' printed first, even when the sub-command is not recognised. For example, "list foo" prints
    ''' them and then the syntax error.
    ''' </summary>
    Private Sub DoList(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        Dim anyList As Boolean = False
        Dim listCommand As String = "*"

        ' The sub-command is lower-cased, so matching ignores case.
        If arguments.Length > 1 Then
            listCommand = LCase(arguments(1))
        End If

        ShowLine("You are {0} at {1} in group {2}", _myUserName, If(String.IsNullOrEmpty(_locationController.LocationName), "[UNKNOWN]", _locationController.LocationName), _locationController.GroupId)
        ListMode()

        If listCommand = "types" OrElse listCommand = "*" Then

            ShowLine()
            ListAlertTypes()
            anyList = True

        End If

        If listCommand = "emergencies" OrElse listCommand = "*" Then

            ShowLine()
            ListEmergencies()
            anyList = True

        End If

        If listCommand = "colleagues" OrElse listCommand = "*" Then

            ShowLine()
            ListColleagues()
            anyList = True

        End If


        If Not anyList Then
            ShowLine("Syntax error.  Use list types|emergencies|colleagues|*")
            Return
        End If

    End Sub

    ''' <summary>
    ''' Sends a duration in whole minutes. Zero and above are accepted, so "pinmaster 15" sends 15
    ''' minutes.
    ''' </summary>
    Private Sub DoPinMaster(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        Dim validSyntax As Boolean = False
        Dim minutes As Integer

        If arguments.Length > 1 Then
            If Integer.TryParse(arguments(1), minutes) Then
                validSyntax = minutes >= 0
            End If
        End If

        If Not validSyntax Then
            ShowLine("Syntax error.  Use DoPinMaster nnn")
            ShowLine("(where nnn = a number of minutes)")
            Return
        End If

        Dim response = _IPMClient.Send(Message.PinMaster.Prepare(TimeSpan.FromMinutes(minutes)))

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)
        End If
    End Sub

    ''' <summary>
    ''' The options start with no flags set. "site" sets the site-settings flag, "licence" sets the
    ''' licence flag, and "*" or no argument sets both.
    ''' </summary>
    Private Sub DoRefresh(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        Dim validSyntax As Boolean = False
        Dim refreshCommand As String = "*"

        If arguments.Length > 1 Then
            refreshCommand = LCase(arguments(1))
        End If

        Dim opts As evtera.lib.Misc.RefreshOptions

        If refreshCommand = "site" OrElse refreshCommand = "*" Then
            validSyntax = True
            opts = opts Or evtera.lib.Misc.RefreshOptions.SiteSettings
        End If

        If refreshCommand = "licence" OrElse refreshCommand = "*" Then
            validSyntax = True
            opts = opts Or evtera.lib.Misc.RefreshOptions.Licence
        End If

        If Not validSyntax Then
            ShowLine("Syntax error.  Use DoRefresh site|licence|*")
            Return
        End If

        Dim response = _IPMClient.Send(Message.Refresh.Prepare(opts))

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)
        End If
    End Sub

    ''' <summary>
    ''' All tokens after the command are joined with single spaces, so names containing spaces work.
    ''' Runs of spaces collapse, so "setlocationname Room  12" requests "Room 12".
    ''' </summary>
    Private Sub DoSetLocationName(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        If arguments.Length < 2 Then
            ShowLine("Syntax error.  Use SetLocationName xxxx")
            Return
        End If

        Dim requestedName As String = String.Join(" ", arguments, 1, arguments.Length - 1)
        Dim response = _IPMClient.Send(Message.SetLocationName.Prepare(requestedName))

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)

            ' Local state changes only when the reply is an AckSetLocationName reporting success.
            ' It then uses the name and group from the reply.
            With TryCast(response, Message.AckSetLocationName)
                If TypeOf response Is Message.AckSetLocationName AndAlso .Success Then
                    LocationChanged(.LocationName, .GroupId)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' With no argument, only the current mode is shown. Otherwise the argument is parsed and sent,
    ''' and the local mode is replaced only when the service acknowledges success.
    ''' </summary>
    Private Sub DoSetMode(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        If arguments.Length < 2 Then
            ListMode()
            ShowLine("To change mode it's ... mode FR|JT")
            Return
        End If

        ' Upper-cased before parsing. Unknown marks an unrecognised mode.
        Dim newMode As evtera.lib.Misc.Classifications = Classification.StringToEnum(arguments(1).ToUpper)

        If newMode = evtera.lib.Misc.Classifications.Unknown Then
            ShowLine("Syntax error.  Use mode FR|JT")
            Return
        End If

        Dim response As IInterProcessMessage = _IPMClient.Send(Message.SetMode.Prepare(newMode))

        If response Is Nothing Then
            ShowLine("Failed to contact service")
        Else
            ShowLine(response.ToString)

            With TryCast(response, Message.AckSetMode)
                If TypeOf response Is Message.AckSetMode AndAlso .Success Then
                    ' The new controller takes its classification and end time from the
                    ' acknowledgement, not from the typed argument.
                    ChangeMode(New ModeController(.Classification, .LastsUntil))
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Changes only the local user name, which later raise and attend messages carry. Nothing is
    ''' sent to the service.
    ''' </summary>
    Private Sub DoSetUserName(arguments() As String)
        If _IPMClient Is Nothing Then
            ShowLine("Not registered with service")
            Return
        End If

        If arguments.Length < 2 Then
            ShowLine("Syntax error.  Use SetUserName xxxx")
            Return
        End If

        _myUserName = String.Join(" ", arguments, 1, arguments.Length - 1)
        ShowLine("OK")
    End Sub

    ''' <summary>
    ''' Does not require registration.
    ''' </summary>
    Private Sub DoMakeDumpFile(arguments() As String)
        Dim mdf As New MiniDumpFile
        mdf.Save()
        ShowLine("Written to " + mdf.Filename)
    End Sub

    ''' <summary>
    ''' Matches the first token without regard to case, and several aliases lead to each routine.
    ''' Callers must pass at least one token: Run checks for that, and Interactive skips blank
    ''' lines.
    ''' </summary>
    Private Sub HandleCommand(Arguments() As String)
        Select Case Arguments(0).ToLower
            Case "?", "help"
                ShowLine(HelpMsg())

            Case "debugger"
                Debugger.Launch()

            Case "doattendemergency", "attendemergency", "attend", "assist"
                DoAttendEmergency(Arguments)

            Case "doemergency", "emergency", "doraiseemergency", "raiseemergency"
                DoRaiseEmergency(Arguments)

            Case "doemergencyover", "emergencyover", "over"
                DoEmergencyOver(Arguments)

            Case "doinstanceend", "instanceend", "end"
                DoInstanceEnd()

            Case "doinstancestart", "instancestart", "start"
                DoInstanceStart()

            Case "dolastuseractivity", "lastuseractivity", "lua"
                DoLastUserActivity()

            Case "dolist", "list"
                DoList(Arguments)

            Case "dopinmaster", "pinmaster"
                DoPinMaster(Arguments)

            Case "dorefresh", "refresh"
                DoRefresh(Arguments)

            Case "dosetlocationname", "setlocationname"
                DoSetLocationName(Arguments)

            Case "dosetusername", "setusername"
                DoSetUserName(Arguments)

            Case "domakedumpfile", "makedumpfile"
                DoMakeDumpFile(Arguments)

            Case "domode", "mode"
                DoSetMode(Arguments)

            Case Else
                ShowLine("Unrecognised command")

        End Select
    End Sub

    ''' <summary>
    ''' Reads commands until QUIT, EXIT or the end of input.
    ''' </summary>
    Private Sub Interactive()
        ShowLine("QUIT or EXIT to finish.  HELP or ? for information")

        While True

            Show("beldavel> ")

            ' The end of input (commands piped in) ends the program like QUIT.
            Dim S As String = Console.ReadLine()?.Trim
            If S Is Nothing Then Exit Sub
            If String.IsNullOrEmpty(S) Then
                Continue While
            End If

            ' Only a line that is exactly "quit" or "exit", in any case, ends the loop. "quit now"
            ' goes to HandleCommand and is reported as unrecognised.
            If String.Compare(S, "quit", True) = 0 OrElse String.Compare(S, "exit", True) = 0 Then
                Exit Sub
            End If

            'tokenize
            Dim ss() As String = S.Split(CommandLineSepChars, StringSplitOptions.RemoveEmptyEntries)

            HandleCommand(ss)
        End While
    End Sub

    ''' <summary>
    ''' The command line, without the program, is one command; none runs the interactive prompt.
    ''' </summary>
    Public Sub Main(arguments() As String)
        Run(arguments)
    End Sub

    ''' <summary>
    ''' Prints the banner and tries to register, then runs one command or the prompt, and
    ''' deregisters at the end if still registered.
    ''' </summary>
    <STAThread()> _
    Public Sub Run(arguments() As String)
        Try
            ShowLine(AboutMsg())

            DoInstanceStart()

            ' Arguments run as a single command. For example, "list emergencies" on the command
            ' line runs that one listing and then exits.
            If arguments.Length > 0 Then
                'one-shot
                HandleCommand(arguments)
            Else
                'interactive
                Interactive()
            End If

            If _IPMClient IsNot Nothing Then DoInstanceEnd()

        Catch ex As Exception
            Console.WriteLine(CType(ex, Object))
            Console.WriteLine("Press any key to continue")
            Console.Read()
        End Try
    End Sub

End Module
