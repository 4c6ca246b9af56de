' Turns inter-process messages into single strings and back, and builds the pipe names they travel
' on. Generate writes the class name, a protocol version and the message's payload fields joined
' by SepChar. Parse splits such a string and maps the first field to a message type through
' MessageClassNameToType. It then creates an instance and hands the fields after the version to
' that instance's Create. The two name tables, MessageClassNameToType and TypeToMessageClassName,
' must give the same name for each type, or a generated message will not parse back. TryParse
' wraps Parse for callers that want a Boolean instead of an exception.
Namespace IPM
    Public Class IPMHelper
        ' MAX 32 char
        ' see: https://stackoverflow.com/a/13328522
        Public Const IPM_PIPENAME_INTO_SERVICE = "Obrenix.EVTERA.IPM.0"

        ''' <summary>
        ''' Field separator shared by Parse and Generate. A payload field that itself contains this
        ''' character would be split into extra fields when parsed, shifting every later field.
        ''' </summary>
        Const SepChar As Char = "¬"c

        ''' <summary>
        ''' Written by Generate as the second field of each message; Parse skips that field without
        ''' comparing it.
        ''' </summary>
        Private Shared _protocolVersion As Integer = 1

        ''' <summary>
        ''' Pipe that the instance with the given process ID listens on. For process 4321 this is
        ''' "Obrenix.EVTERA.IPM.4321".
        ''' </summary>
        Public Shared Function IPM_PIPENAME_INTO_INSTANCE(PID As Integer)
            Return String.Format("Obrenix.EVTERA.IPM.{0}", PID)
        End Function

        ''' <summary>
        ''' Builds the same name from the current process's ID, so an instance can open the pipe
        ''' that other processes address to it through the PID overload.
        ''' </summary>
        Public Shared Function IPM_PIPENAME_INTO_INSTANCE()
            Return String.Format("Obrenix.EVTERA.IPM.{0}", Diagnostics.Process.GetCurrentProcess.Id)
        End Function

        ''' <summary>
        ''' Throws rather than returning Nothing. It raises ArgumentNullException for null or empty
        ''' input, and FormatException for fewer than two fields, an unknown class name, or any
        ''' failure inside the message's Create.
        ''' </summary>
        Public Shared Function Parse(msgIn As String) As IInterProcessMessage
            If String.IsNullOrEmpty(msgIn) Then
                Throw New ArgumentNullException("msg")
            End If

            ' StringSplitOptions.None keeps empty fields, so a payload entry written as empty
            ' (such as an absent address in AckGetStatus) still holds its slot and later fields
            ' keep their indexes.
            Dim parts() As String = msgIn.Split({SepChar}, StringSplitOptions.None)
            If parts.Length < 2 Then
                Throw New FormatException(String.Format("msgIn should contain minimum 2 parts separated by {0}", SepChar))
            End If

            Dim msgType = MessageClassNameToType(parts(0))
            If msgType Is Nothing Then
                Throw New FormatException(String.Format("The message class ({0}) is not recognised", parts(0)))
            End If

            ' VB sizes arrays by upper bound, so this gives parts.Length - 2 elements. For
            ' example, "Ack¬1¬OK" splits into three parts and yields the one-element payload
            ' {"OK"}; with exactly two parts the upper bound is -1 and the payload is empty.
            Dim payload(parts.Length - 3) As String

            ' Copying starts at index 2, dropping the class name and the version field.
            Array.Copy(parts, 2, payload, 0, payload.Length)

            ' Activator needs a public parameterless constructor on the message class to build the
            ' instance before Create fills it.
            Dim msgOut = CType(Activator.CreateInstance(msgType), IInterProcessMessage)
            Try
                msgOut.Create(payload)
                Return msgOut
            Catch e As Exception
                ' Any exception from Create, such as an index past the end of a short payload or a
                ' failed number parse, comes back as FormatException naming the class, with the
                ' original as inner exception.
                Throw New FormatException(String.Format("Error parsing {0}", parts(0)), e)
            End Try

        End Function

        ''' <summary>
        ''' Matches the first field exactly and case-sensitively; an unknown name returns Nothing,
        ''' which Parse turns into a FormatException.
        ''' </summary>
        Public Shared Function MessageClassNameToType(commandName As String) As Type
            Select Case commandName
                Case "Ack" : Return GetType(Message.Ack)
                Case "AckGetColleagueList" : Return GetType(Message.AckGetColleagueList)
                Case "GetColleagueList" : Return GetType(Message.GetColleagueList)
                Case "InstanceStart" : Return GetType(Message.InstanceStart)
                Case "InstanceEnd" : Return GetType(Message.InstanceEnd)
                Case "AckInstanceStart" : Return GetType(Message.AckInstanceStart)
                Case "LastUserActivity" : Return GetType(Message.LastUserActivity)
                Case "PinMaster" : Return GetType(Message.PinMaster)
                Case "SetLicence" : Return GetType(Message.SetLicence)
                Case "Refresh" : Return GetType(Message.Refresh)
                Case "AttendingEmergency" : Return GetType(Message.AttendingEmergency)
                Case "RaiseEmergency" : Return GetType(Message.RaiseEmergency)
                Case "EmergencyOver" : Return GetType(Message.EmergencyOver)
                Case "SetMode" : Return GetType(Message.SetMode)
                Case "AckSetMode" : Return GetType(Message.AckSetMode)
                Case "SetLocationName" : Return GetType(Message.SetLocationName)
                Case "AckSetLocationName" : Return GetType(Message.AckSetLocationName)
                Case "GetStatus" : Return GetType(Message.GetStatus)
                Case "AckGetStatus" : Return GetType(Message.AckGetStatus)
                Case "SetSiteConfiguration" : Return GetType(Message.SetSiteConfiguration)
                Case "SettingsChanged" : Return GetType(Message.SettingsChanged)

                Case Else : Return Nothing
            End Select

        End Function

        ''' <summary>
        ''' Compares with Is, so only the exact listed types match; a subclass or an unlisted type
        ''' falls through to Nothing.
        ''' </summary>
        Public Shared Function TypeToMessageClassName(type As Type) As String
            ' Select Case True runs the first Case whose condition is True, which makes this a
            ' chain of type comparisons.
            Select Case True
                Case type Is GetType(Message.Ack)
                    Return "Ack"
                Case type Is GetType(Message.AckGetColleagueList)
                    Return "AckGetColleagueList"
                Case type Is GetType(Message.AckGetStatus)
                    Return "AckGetStatus"
                Case type Is GetType(Message.AckInstanceStart)
                    Return "AckInstanceStart"
                Case type Is GetType(Message.AckSetLocationName)
                    Return "AckSetLocationName"
                Case type Is GetType(Message.AckSetMode)
                    Return "AckSetMode"
                Case type Is GetType(Message.AttendingEmergency)
                    Return "AttendingEmergency"
                Case type Is GetType(Message.EmergencyOver)
                    Return "EmergencyOver"
                Case type Is GetType(Message.GetColleagueList)
                    Return "GetColleagueList"
                Case type Is GetType(Message.GetStatus)
                    Return "GetStatus"
                Case type Is GetType(Message.InstanceEnd)
                    Return "InstanceEnd"
                Case type Is GetType(Message.InstanceStart)
                    Return "InstanceStart"
                Case type Is GetType(Message.LastUserActivity)
                    Return "LastUserActivity"
                Case type Is GetType(Message.PinMaster)
                    Return "PinMaster"
                Case type Is GetType(Message.RaiseEmergency)
                    Return "RaiseEmergency"
                Case type Is GetType(Message.Refresh)
                    Return "Refresh"
                Case type Is GetType(Message.SetLicence)
                    Return "SetLicence"
                Case type Is GetType(Message.SetLocationName)
                    Return "SetLocationName"
                Case type Is GetType(Message.SetMode)
                    Return "SetMode"
                Case type Is GetType(Message.SetSiteConfiguration)
                    Return "SetSiteConfiguration"
                Case type Is GetType(Message.SettingsChanged)
                    Return "SettingsChanged"
            End Select

            Return Nothing

        End Function

        ''' <summary>
        ''' Null or empty input still throws ArgumentNullException instead of returning False. Every
        ''' other Parse failure returns False and leaves msgOut as the caller passed it.
        ''' </summary>
        Public Shared Function TryParse(msgIn As String, ByRef msgOut As IInterProcessMessage) As Boolean
            If String.IsNullOrEmpty(msgIn) Then
                Throw New ArgumentNullException("msg")
            End If
            Try
                msgOut = Parse(msgIn)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' For an Ack whose message is OK, the output is "Ack¬1¬OK".
        ''' </summary>
        Public Shared Function Generate(msg As IInterProcessMessage) As String
            If msg Is Nothing Then
                Throw New ArgumentNullException("msg")
            End If

            Dim sb As New System.Text.StringBuilder
            sb.Append(evtera.lib.IPM.IPMHelper.TypeToMessageClassName(msg.GetType()))
            sb.Append(SepChar)
            sb.Append(_protocolVersion)
            sb.Append(SepChar)
            ' String.Join writes a Nothing entry as an empty field, which Create methods with
            ' optional values read back as Nothing.
            sb.Append(String.Join(SepChar, msg.GetPayload))

            Return sb.ToString
        End Function

    End Class
End Namespace
