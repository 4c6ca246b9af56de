Imports belvotia.lib.ISM
Imports belvotia.lib
Imports evtera.lib
Imports obrenix.lib
Imports System.Net
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Collects an activation code for a licence that is valid but incomplete, either typed by the user
''' or offered by another station on the network. On load, a run started with "-onupgrade" whose
''' licence needs no code exits at once. Otherwise the form opens a TCP listener, and on an
''' installer run it broadcasts a licence request over UDP carrying that listener's port. Offers
''' that arrive are routed through InterStationMessageReceived to ShowThisLicence, which keeps only
''' the first complete licence for the same site. A typed code is checked when the field loses focus
''' and saved by Continue, and suppressPromptOnClose is set before each programmatic exit so the
''' closing prompt is skipped.
''' </summary>
Public Class MainForm
    ''' <summary>
    ''' Holds the first acceptable licence offered by another station; while it is set,
    ''' ShowThisLicence ignores any later offers.
    ''' </summary>
    Private _colleaguesLicence As Licence
    ''' <summary>
    ''' Created in MainForm_Load; RequestLicenceFromMyColleagues reads its port, so that search must
    ''' not run before load.
    ''' </summary>
    Private _TCPListener As TCPIn

    Public Property ColleaguesLicence As Licence
        Get
            Return _colleaguesLicence
        End Get
        Set(value As Licence)
            _colleaguesLicence = value
        End Set
    End Property
    Private suppressPromptOnClose As Object = False


    ''' <summary>
    ''' Fetched once when the form is built; every later check and the saved change work on this
    ''' same instance.
    ''' </summary>
    Private existingLicence As Licence = Licence.Fetch()

    Private Function CodeNeeded() As Boolean
        ' For example, a licence that is valid but not complete returns True; an invalid or
        ' already complete licence returns False.
        Return existingLicence.IsValid AndAlso Not existingLicence.IsComplete
    End Function

    Private Function LaunchedByInstaller() As Boolean
        Dim theArgs = Environment.GetCommandLineArgs
        For Each anArg In theArgs
            ' ToUpper makes the match case-insensitive, so "-onUpgrade" also counts; with no match
            ' the loop ends and the function returns the default False.
            If anArg.ToUpper = "-ONUPGRADE" Then
                Return True
            End If
        Next anArg
    End Function

    ''' <summary>
    ''' Each detection exception becomes its own user-facing message in errorMessage, so the caller
    ''' can show it beside the field.
    ''' </summary>
    Private Function IsASuitableCode(value As String, ByRef errorMessage As String) As Boolean
        Dim theCode As ActivationCodeBase

        Try
            theCode = ActivationCodeTypeDetector.Detect(ActivationCodeFld.Text)
        Catch ex As EmptyActivationCodeException
            errorMessage = "Please enter your activation code"
            Return False
        Catch ex As InvalidCharsInActivationCodeException
            errorMessage = "Invalid characters in your activation code"
            Return False
        Catch ex As InvalidLengthActivationCodeException
            errorMessage = "Invalid activation code"
            Return False
        Catch ex As InvalidActivationCodeException
            errorMessage = "Invalid activation code"
            Return False
        End Try

        ' A code that parses but has TypeId 0 or below is rejected as incomplete rather than as
        ' malformed.
        If theCode.TypeId < 1 Then
            errorMessage = "Activation code isn't complete - might be from an earlier version"
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub PersistChangeToLicence(value As String)
        Dim newCode = ActivationCodeTypeDetector.Detect(value)

        ' Stores the code's config-site password stamped with the current UTC time, then writes
        ' the whole licence back.
        existingLicence.SetSiteConfigPassword(CType(newCode, ActivationCodeType1).ConfigSitePassword, DateTime.UtcNow)
        existingLicence.Persist()
    End Sub

    Private Sub RequestLicenceFromMyColleagues()
        If Not MyNetwork.AnyNetworkAvailable Then
            LicenceIFoundLbl.Text = "No network"
            Exit Sub
        End If

        LicenceIFoundLbl.Text = "Searching ..."
        ' Clearing the accepted licence lets this search round accept a fresh offer.
        ColleaguesLicence = Nothing

        Dim theUDPSender As New UDPOut(MyNetwork.GetInstance.IPAddress, 0)
        Try
            ' The request carries the listener's port so that answering stations know where to
            ' send their OfferLicence reply.
            Dim RequestLicenceMessage = belvotia.lib.ISM.Message.RequestLicence.Prepare(CUShort(_TCPListener.ClientEndPoint.Port))
            RequestLicenceMessage.SiteSpecific = True
            For Each AWellKnownPort In Constants.WellKnownPorts
                ' One broadcast per well-known port; the Finally block closes the sender even if a
                ' send throws.
                Dim theDestination As New IPEndPoint(IPAddress.Broadcast, AWellKnownPort)
                theUDPSender.Send(RequestLicenceMessage, theDestination, 0, TimeSpan.Zero)
            Next AWellKnownPort
        Finally
            theUDPSender.Close()
        End Try
    End Sub

    Private Sub InterStationMessageError(sender As Object, e As InterStationMessageErrorEventArgs)
        MessageBox.Show(Me, e.Exception.ToString())
    End Sub

    Private Sub ShowThisLicence(aLicence As Licence)
        ' Offers arrive on the listener's thread, so the call re-enters on the UI thread before it
        ' touches the label.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Licence)(AddressOf ShowThisLicence), New Object() {aLicence})
        Else
            ' The check and the setting of ColleaguesLicence happen under a lock on the form.
            SyncLock Me
                If Not (ColleaguesLicence Is Nothing) Then
                    ' we already have one
                    Exit Sub
                End If

                ' Is it the right licence?
                If Not aLicence.SiteId.Equals(existingLicence.SiteId) Then
                    LicenceIFoundLbl.Text = "Ignored " + aLicence.SiteId.Value + " - wrong site"
                    Exit Sub
                End If

                ' Is it good to go?
                If Not aLicence.IsComplete Then
                    LicenceIFoundLbl.Text = "Ignored " + aLicence.SiteId.Value + " - insufficient"
                    Exit Sub
                End If

                ColleaguesLicence = aLicence
                LicenceIFoundLbl.Text = aLicence.ToString

                ' On an installer run the first acceptable offer is saved and the application
                ' exits without the closing prompt.
                If LaunchedByInstaller() Then
                    aLicence.Persist()
                    suppressPromptOnClose = True
                    ' all done. Shut down now
                    Application.Exit()
                End If
            End SyncLock
        End If
    End Sub

    Private Sub HandleISMOfferLicence(e As InterStationMessageReceivedEventArgs)
        Dim theMessage = CType(e.MsgIn, belvotia.lib.ISM.Message.OfferLicence)
        ShowThisLicence(theMessage.Licence)
    End Sub

    Private Sub InterStationMessageReceived(listener As Object, e As InterStationMessageReceivedEventArgs)
        ' Dispatches on the message type; only OfferLicence is handled and every other message is
        ' ignored.
        Select Case True
            Case TypeOf e.MsgIn Is belvotia.lib.ISM.Message.OfferLicence
                HandleISMOfferLicence(e)
            Case Else
                Return
        End Select
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If suppressPromptOnClose Then
            Exit Sub
        End If

        Dim promptMessage As String = "Are you sure you want to cancel?"
        ' Each {0} is replaced by vbCrLf in String.Format below, so the extra warning follows a
        ' blank line.
        If Not existingLicence.IsComplete Then
            promptMessage += "{0}{0}If you cancel now the software upgrade will complete but the activation code will still be required before Little Green Button can be used."
        End If

        Const promptHeader As String = "Warning"
        ' No is the default button, and answering No cancels the close.
        If MessageBox.Show(
                    String.Format(promptMessage, vbCrLf), promptHeader,
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button2) = DialogResult.No Then
            e.Cancel = True
        End If
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Environment.ExitCode = 0
        If LaunchedByInstaller() Then
            ' An installer run needs this form only when a code is still missing.
            If Not CodeNeeded() Then
                ' we don't need a code from this user
                suppressPromptOnClose = True
                Application.Exit()
                Exit Sub
            End If
        End If

        LicenceIFoundLbl.Text = String.Empty
        Me.ActiveControl = ActivationCodeFld

        ' Port 0 asks for any free port, which the licence request later reads back from the
        ' listener.
        Dim localEndPoint As New IPEndPoint(IPAddress.Any, 0)

        _TCPListener = New TCPIn(localEndPoint.Address, localEndPoint.Port, SiteId.AllSites)
        AddHandler _TCPListener.OnErrorEvent, AddressOf InterStationMessageError
        AddHandler _TCPListener.OnMessageReceivedEvent, AddressOf InterStationMessageReceived


        ' Only installer runs search automatically; otherwise a double-click on the label starts a
        ' search.
        If LaunchedByInstaller() Then
            Me.RequestLicenceFromMyColleagues()
        End If

        obrenix.lib.Misc.SetTopMost(Me.Handle)
    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As EventArgs) Handles CancelBtn.Click
        ' This exit still passes through FormClosing, so the confirmation prompt is shown.
        Application.Exit()
    End Sub

    Private Sub ContinueBtn_Click(sender As Object, e As EventArgs) Handles ContinueBtn.Click
        PersistChangeToLicence(ActivationCodeFld.Text)
        suppressPromptOnClose = True
        Application.Exit()
    End Sub

    Private Sub ActivationCodeFld_Validated(sender As Object, e As EventArgs) Handles ActivationCodeFld.Validated
        ErrorProvider1.SetError(ActivationCodeFld, String.Empty)
    End Sub

    Private Sub ActivationCodeFld_Validating(sender As Object, e As CancelEventArgs) Handles ActivationCodeFld.Validating
        Dim ErrorMessage As String = Nothing
        If Not IsASuitableCode(ActivationCodeFld.Text, ErrorMessage) Then
            e.Cancel = True
            ' Selecting all the text lets the user retype it, while e.Cancel keeps the focus in
            ' the field.
            ActivationCodeFld.Select(0, ActivationCodeFld.Text.Length)
            ErrorProvider1.SetError(ActivationCodeFld, ErrorMessage)
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim globalSettings = Configuration.global_settings.Fetch
        ' Shell execute opens the configured web address with the system's default handler.
        System.Diagnostics.Process.Start(New ProcessStartInfo(globalSettings.MyEVTERADotCom.AbsoluteUri) With {
                .UseShellExecute = True
            })
    End Sub

    Private Sub LicenceIFoundLbl_DoubleClick(sender As Object, e As EventArgs) Handles LicenceIFoundLbl.DoubleClick
        ' Clicking again repeats the broadcast and resets any licence already accepted.
        Me.RequestLicenceFromMyColleagues()
    End Sub
End Class
