Imports belvotia.lib.ISM
Imports belvotia.lib

Public Class SelectLicenceForm
    ''' <summary>
    ''' Created in Load with address Any and port 0; the port it then reports through ClientEndPoint
    ''' is what RequestLicence puts in each request so that offers come back to this listener.
    ''' FormClosed detaches its handlers, closes it and clears it.
    ''' </summary>
    Private _TCPListener As TCPIn
    Dim _myTraceSource As New System.Diagnostics.TraceSource("ralrobex")
    ''' <summary>
    ''' Previously owned licence
    ''' </summary>
    Dim _existingLicence As evtera.lib.Licence
    ''' <summary>
    ''' Backing field for SelectedLicence. The validation code assigns it only after
    ''' ValidationThatAppliesToAll passes on page 0 or page 1.
    ''' </summary>
    Dim _selectedLicence As evtera.lib.Licence
    ''' <summary>
    ''' Setting the property also copies the licence's site id, site name and expiry date into the
    ''' summary fields through RefreshLicenceFields, so the value assigned must not be Nothing.
    ''' </summary>
    Public Property SelectedLicence() As evtera.lib.Licence
        Get
            Return _selectedLicence
        End Get
        Set(value As evtera.lib.Licence)
            _selectedLicence = value
            RefreshLicenceFields()
        End Set
    End Property

    ''' <summary>
    ''' Reads _existingLicence, so it must run after Load has fetched it. The link range is found by
    ''' IndexOf on the full label text, which means the first match is used. For example, "here" in
    ''' "No activation code?  Click here to sign up for a free trial." starts at index 27, giving a
    ''' link of start 27 and length 4.
    ''' </summary>
    Private Sub PrepareFreeTrialLinkLabel()
        Dim linktext As String
        If _existingLicence.IsValid Then
            Dim gs = evtera.lib.Configuration.global_settings.Fetch
            linktext = gs.MyEVTERADotCom.Host
            Me.FreeTrialLabel.Text = String.Format("No activation code?  Existing customers can find their activation code at {0}", linktext)
        Else
            linktext = "here"
            Me.FreeTrialLabel.Text = "No activation code?  Click here to sign up for a free trial."
        End If
        ' Start and length through the constructor: Mono's Link throws on setting them while it has no owner.
        Dim l As New LinkLabel.Link(Me.FreeTrialLabel.Text.IndexOf(linktext), linktext.Length)
        Me.FreeTrialLabel.Links.Add(l)
    End Sub

#Region " Discovery "
    ''' <summary>
    ''' Add or update a known device to the list and screen
    ''' </summary>
    ''' <param name="aLicence">The device to add or update</param>
    ''' <remarks></remarks>
    Private Sub AddLicence(aLicence As evtera.lib.Licence)
        ' Only complete licences are listed; incomplete ones are dropped before any marshalling to
        ' the UI thread.
        If Not aLicence.IsComplete Then
            'ignore async updates - there should be a more recent version of this message later
            Exit Sub
        End If
        ' Listener events can arrive off the UI thread. Invoke runs this same method again on the
        ' UI thread and waits for it, and that second pass takes the Else branch.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of evtera.lib.Licence)(AddressOf AddLicence), aLicence)
        Else
            ' Shares the form lock with ClearLicences so that clearing and adding do not
            ' interleave.
            SyncLock Me
                ' Entries are matched by SiteId against the licence stored in each item's Tag. The
                ' first offer for a site is kept, and any later offer for that site is ignored.
                For Each lvi As ListViewItem In Me.ListView1.Items
                    If aLicence.SiteId.Equals(CType(lvi.Tag, evtera.lib.Licence).SiteId) Then
                        ' same licence ... ignore
                        Exit Sub
                    End If
                Next
                ' Subitems go in column order: site id, site name with postal code, then expiry.
                ' Load removes the expiry column header, so the third subitem has no column to
                ' show in.
                Dim lvi1 As New ListViewItem
                lvi1.Text = aLicence.SiteId.ToString
                lvi1.SubItems.Add(aLicence.SiteNameAndPostalCode)
                lvi1.SubItems.Add(CStr(aLicence.ExpiryDate))
                ' The Tag holds the full licence. The duplicate check above and ValidateTabPage1
                ' both read it back from here.
                lvi1.Tag = aLicence
                lvi1.ImageKey = "page_key.png"
                Me.ListView1.Items.Add(lvi1)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Called at the start of every broadcast, so the list holds only the replies received after
    ''' it.
    ''' </summary>
    Private Sub ClearLicences()
        SyncLock Me
            Me.ListView1.Items.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Error from the ISM TCP Listener
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InterStationMessageError(sender As Object, e As belvotia.lib.ISM.InterStationMessageErrorEventArgs)
        MessageBox.Show(Me, e.Exception.ToString)
    End Sub

    Private Sub HandleISMOfferLicence(e As belvotia.lib.ISM.InterStationMessageReceivedEventArgs)
        ' The dispatcher calls this only for messages already tested as OfferLicence, so the cast
        ' matches.
        Dim msg = CType(e.MsgIn, belvotia.lib.ISM.Message.OfferLicence)
        AddLicence(msg.Licence)
    End Sub

    ''' <summary>
    ''' Received an ISM message from the ISM TCP Listener
    ''' </summary>
    ''' <param name="listener"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InterStationMessageReceived(listener As Object, e As belvotia.lib.ISM.InterStationMessageReceivedEventArgs)
        ' Select Case True picks the first matching TypeOf test. Any message type not listed is
        ' ignored.
        Select Case True
            Case TypeOf e.MsgIn Is belvotia.lib.ISM.Message.OfferLicence
                HandleISMOfferLicence(e)
        End Select
    End Sub
#End Region

#Region " Fill in fields from the selected licence status "
    ''' <summary>
    ''' Requires _selectedLicence to be set. The expiry is formatted with the long date pattern of
    ''' the current UI culture, so the text differs between cultures.
    ''' </summary>
    Private Sub RefreshLicenceFields()
        Me.SiteIdField.Text = _selectedLicence.SiteId.ToString
        Me.SiteNameField.Text = _selectedLicence.SiteNameAndPostalCode
        Me.ExpiryDateField.Text = _selectedLicence.ExpiryDate.ToString(Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.LongDatePattern)
    End Sub
#End Region

    ''' <summary>
    ''' Discovery broadcast, run on entering page 1 and on Refresh. Exceptions are not caught here;
    ''' both callers log them.
    ''' </summary>
    Private Sub RequestLicence()
        ClearLicences()
        ' With no network the user is warned and the list stays empty, because it was already
        ' cleared above.
        If Not evtera.lib.MyNetwork.AnyNetworkAvailable Then
            Windows.Forms.MessageBox.Show(My.Resources.localisable.SelectLicenceForm_RequestLicence_NetworkUnavailable_Text,
                         My.Resources.localisable.SelectLicenceForm_RequestLicence_NetworkUnavailable_Caption,
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' A temporary sender bound to any address and port 0. The Finally block closes it even
        ' when a Send throws.
        Dim tmpClient As New UDPOut(Net.IPAddress.Any, 0)
        Try
            ' ask all devices for a list of their configuration settings
            Dim m = belvotia.lib.ISM.Message.RequestLicence.Prepare(CType(Me._TCPListener.ClientEndPoint.Port, UInt16))
            m.SiteSpecific = False
            ' Sends one copy of the request to the limited broadcast address on each well-known
            ' port.
            For Each port In evtera.lib.Constants.WellKnownPorts
                Dim remoteEndPoint As New Net.IPEndPoint(Net.IPAddress.Broadcast, CType(port, Integer))
                tmpClient.Send(m, remoteEndPoint, 0US, TimeSpan.Zero)
            Next
        Finally
            tmpClient.Close()
        End Try
    End Sub
    Private Sub PreparePage0()
    End Sub
    ''' <summary>
    ''' A failed broadcast is only traced, and the page is still shown with an empty list.
    ''' </summary>
    Private Sub PreparePage1()
        Try
            RequestLicence()
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, "{0}", ex)
        End Try
    End Sub
    Private Sub PreparePage2()
    End Sub

    ''' <summary>
    ''' Sets the tab first, then the buttons. Previous is enabled on pages 1 and 2, Next shows on
    ''' pages 0 and 1, and Finish shows only on page 2. Entering page 1 always broadcasts again,
    ''' including when coming back from page 2.
    ''' </summary>
    Private Sub MoveToPage(NewPage As Integer)
        Me.ExtendedTabControl1.SelectedIndex = NewPage
        Me.PreviousButton.Enabled = (Me.ExtendedTabControl1.SelectedIndex > 0)
        Me.NextButton.Visible = (Me.ExtendedTabControl1.SelectedIndex < 2)
        Me.FinishButton.Visible = (Me.ExtendedTabControl1.SelectedIndex = 2)
        Select Case NewPage
            Case 0 : PreparePage0()
            Case 1 : PreparePage1()
            Case 2 : PreparePage2()
        End Select
    End Sub
    ''' <summary>
    ''' Checks run in order and stop at the first refusal: completeness, then an older licence for
    ''' the same site, then a confirmation to change site, then a confirmation for an expired
    ''' licence. A licence for a different site that has also expired asks twice. Both prompts
    ''' default to No, so pressing Enter declines.
    ''' </summary>
    Private Function ValidationThatAppliesToAll(tmpLicence As evtera.lib.Licence) As Boolean
        If Not tmpLicence.IsComplete Then
            MessageBox.Show(Me, "Licence file isn't complete - might be from an earlier version", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        ' Both site comparisons run only when an existing licence exists. With none, only the
        ' completeness and expiry checks apply.
        If _existingLicence.Exists AndAlso _existingLicence.SiteId.Equals(tmpLicence.SiteId) Then
            If _existingLicence.NewerThan(tmpLicence) Then
                'this licence is older than the existing one
                MessageBox.Show(Me, "Older than the existing licence.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        End If
        If _existingLicence.Exists AndAlso Not _existingLicence.SiteId.Equals(tmpLicence.SiteId) Then
            ' check that the user really wants to change the licence
            If MessageBox.Show(Me, $"Switch this workstation to licence belonging to {tmpLicence.SiteName} ({tmpLicence.SiteId}).  Are you sure?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Return False
            End If
        End If
        If tmpLicence.HasExpired Then
            If MessageBox.Show(Me, $"Expired on {tmpLicence.ExpiryDate:D}.  Are you sure you want to use this licence?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Choosing the share-existing option passes here, and its selection is validated on page 1
    ''' instead. If no option is checked, the function ends without a Return and yields False, the
    ''' Boolean default.
    ''' </summary>
    Private Function ValidateTabPage0() As Boolean
        If ShareExistingRadioButton.Checked Then Return True
        If EnterActivationCodeRadioButton.Checked Then
            Dim activationCode As evtera.lib.ActivationCodeBase
            Dim tmpLicence As evtera.lib.Licence
            Dim LicenceServer As evtera.lib.LicenceServer
            Try
                ' Detect reports each problem as its own exception type. Only the empty case skips
                ' SelectAll, since there is no text to select. Exceptions of other types propagate
                ' to the caller.
                activationCode = evtera.lib.ActivationCodeTypeDetector.Detect(Me.ActivationCodeFld.Text)
            Catch ex As evtera.lib.EmptyActivationCodeException
                Me.ActivationCodeFld.Focus()
                MessageBox.Show(Me, "Please enter your activation code", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Catch ex As evtera.lib.InvalidCharsInActivationCodeException
                Me.ActivationCodeFld.Focus()
                Me.ActivationCodeFld.SelectAll()
                MessageBox.Show(Me, "Invalid characters in your activation code", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Catch ex As evtera.lib.InvalidLengthActivationCodeException
                Me.ActivationCodeFld.Focus()
                Me.ActivationCodeFld.SelectAll()
                MessageBox.Show(Me, "Invalid activation code", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Catch ex As evtera.lib.InvalidActivationCodeException
                Me.ActivationCodeFld.Focus()
                Me.ActivationCodeFld.SelectAll()
                MessageBox.Show(Me, "Invalid activation code", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            ' Only the site id taken from the code is used. The full licence comes from the
            ' licence server, and any failure shows its message and keeps the user on page 0.
            tmpLicence = New evtera.lib.Licence With {.SiteId = New evtera.lib.SiteId(activationCode.SiteId)}
            LicenceServer = New evtera.lib.LicenceServer
            Try
                tmpLicence = LicenceServer.FetchLicence(tmpLicence)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            ' A LicenceKey code needs nothing further. A ConfigSiteCode also carries a site
            ' configuration password, which is stored on the fetched licence with the current UTC
            ' time. The cast depends on that type id matching ActivationCodeType1.
            Select Case activationCode.TypeId
                Case evtera.lib.ActivationCodeTypes.LicenceKey
                Case evtera.lib.ActivationCodeTypes.ConfigSiteCode
                    Dim sp = CType(activationCode, evtera.lib.ActivationCodeType1)
                    tmpLicence.SetSiteConfigPassword(sp.ConfigSitePassword, DateTime.UtcNow)
            End Select
            If Not ValidationThatAppliesToAll(tmpLicence) Then Return False
            ' Assigned only after validation, so a rejected licence never reaches the summary
            ' page.
            SelectedLicence = tmpLicence
            Return True
        End If
        If FromFileRadioButton.Checked Then
            ' An empty name is checked before file existence, so each case gets its own message.
            If String.IsNullOrEmpty(Me.FromFilenameFld.Text) Then
                Me.FromFilenameFld.Focus()
                MessageBox.Show(Me, "Please enter a filename", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            If Not System.IO.File.Exists(Me.FromFilenameFld.Text) Then
                Me.FromFilenameFld.Focus()
                MessageBox.Show(Me, "File not found", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            Dim tmpLicence As evtera.lib.Licence
            Try
                ' Loaded with every protection measure applied. A CryptographicException is
                ' reported as an invalid licence file; any other exception shows its own message.
                tmpLicence = evtera.lib.Licence.FromBytes(System.IO.File.ReadAllBytes(Me.FromFilenameFld.Text), evtera.lib.Licence.ProtectionMeasure.All)
            Catch ex As System.Security.Cryptography.CryptographicException
                Me.FromFilenameFld.Focus()
                MessageBox.Show(Me, "Invalid licence file", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Catch ex As Exception
                Me.FromFilenameFld.Focus()
                MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            If Not ValidationThatAppliesToAll(tmpLicence) Then
                Return False
            Else
                SelectedLicence = tmpLicence
                Return True
            End If
        End If
    End Function
    Private Function ValidateTabPage1() As Boolean
        ' Only the first selected index is used if several items are selected.
        If ListView1.SelectedIndices.Count = 0 Then
            MessageBox.Show(Me, "Please select a licence", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Dim tmpLicence As evtera.lib.Licence
        tmpLicence = CType(ListView1.Items(ListView1.SelectedIndices(0)).Tag, evtera.lib.Licence)
        Dim LicenceServer As New evtera.lib.LicenceServer
        ' The wait cursor covers just the server fetch, and the Finally block restores it.
        Me.Cursor = Cursors.WaitCursor
        Try
            Try
                ' Refreshes the offered licence from the server. If this fails, the warning is
                ' traced and the copy received by broadcast is validated and used instead.
                tmpLicence = LicenceServer.FetchLicence(tmpLicence)
            Catch ex As Exception
                _myTraceSource.TraceEvent(TraceEventType.Warning, 0, "{0}", ex)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
        If Not ValidationThatAppliesToAll(tmpLicence) Then Return False
        SelectedLicence = tmpLicence
        Return True
    End Function

#Region " Button event processing "
    ''' <summary>
    ''' Back from page 2 returns along the forward route: to the list for share-existing, otherwise
    ''' to page 0. Returning to page 1 broadcasts again.
    ''' </summary>
    Private Sub PreviousButton_Click(sender As Object, e As EventArgs) Handles PreviousButton.Click
        Select Case Me.ExtendedTabControl1.SelectedIndex
            Case 0
            Case 1 : MoveToPage(0)
            Case 2 : If ShareExistingRadioButton.Checked Then MoveToPage(1) Else MoveToPage(0)
        End Select
    End Sub

    Private Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click
        Select Case Me.ExtendedTabControl1.SelectedIndex
            Case 0
                ' Page 0 leads to the list page for share-existing. The activation code and file
                ' options have already produced SelectedLicence, so they go straight to the
                ' summary.
                If ValidateTabPage0() Then
                    If ShareExistingRadioButton.Checked Then
                        MoveToPage(1)
                    Else
                        MoveToPage(2)
                    End If
                End If
            Case 1
                If ValidateTabPage1() Then MoveToPage(2)
            Case 2
        End Select
    End Sub
#End Region

#Region " form events processing "
    Private Sub SelectLicenceForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The check covers a close before Load created the listener. Handlers are removed before
        ' Close so that no further events reach this form.
        If _TCPListener IsNot Nothing Then
            RemoveHandler _TCPListener.OnErrorEvent, AddressOf InterStationMessageError
            RemoveHandler _TCPListener.OnMessageReceivedEvent, AddressOf InterStationMessageReceived
            _TCPListener.Close()
            _TCPListener = Nothing
        End If
    End Sub

    Private Sub SelectLicenceForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = evtera.control.lib.PublicResource.ralrobex
        ' Page 0's preparation is empty, so running it before the listener exists is harmless.
        ' Page 1 needs the listener, which is created just below.
        MoveToPage(0)
        ' prepare to listen for ISM messages
        Dim tmpEndPoint As New Net.IPEndPoint(Net.IPAddress.Any, 0)
        _TCPListener = New TCPIn(tmpEndPoint.Address, tmpEndPoint.Port, evtera.lib.SiteId.AllSites)
        AddHandler _TCPListener.OnErrorEvent, AddressOf InterStationMessageError
        AddHandler _TCPListener.OnMessageReceivedEvent, AddressOf InterStationMessageReceived
        Me.ListView1.Columns.Remove(Me.ExpiryDateColumnHeader)

        ' Must be fetched before PrepareFreeTrialLinkLabel, which reads it. The link click handler
        ' and the validation checks read it later too.
        _existingLicence = evtera.lib.Licence.Fetch
        PrepareFreeTrialLinkLabel()
    End Sub

    ''' <summary>
    ''' One handler serves the Click of two radio buttons and the CheckedChanged of the third. The
    ''' CheckedChanged also catches FindLicenceFileButton setting Checked from code. Each text field
    ''' is enabled only while its own option is checked.
    ''' </summary>
    Private Sub EnterActivationCodeRadioButton_Click(sender As Object, e As EventArgs) Handles EnterActivationCodeRadioButton.Click, ShareExistingRadioButton.Click, FromFileRadioButton.CheckedChanged
        Me.ActivationCodeFld.Enabled = Me.EnterActivationCodeRadioButton.Checked
        Me.FromFilenameFld.Enabled = Me.FromFileRadioButton.Checked
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim gs = evtera.lib.Configuration.global_settings.Fetch
        MainForm.OpenInBrowser(gs.MyEVTERADotCom.AbsoluteUri)
    End Sub

    ''' <summary>
    ''' Repeats the broadcast, which clears the list first. Failures are traced and also shown to
    ''' the user.
    ''' </summary>
    Private Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Try
            RequestLicence()
        Catch ex As Exception
            _myTraceSource.TraceEvent(TraceEventType.Error, 0, "{0}", ex)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        ' A double-click acts like Next, so on page 1 it validates the clicked selection and moves
        ' to the summary.
        NextButton.PerformClick()
    End Sub

    Private Sub FreeTrialLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles FreeTrialLabel.LinkClicked
        Dim returnUrl As String
        ' Makes the same IsValid choice as PrepareFreeTrialLinkLabel, so the opened URL matches
        ' the label text.
        If _existingLicence.IsValid Then
            Dim gs = evtera.lib.Configuration.global_settings.Fetch
            returnUrl = gs.MyEVTERADotCom.AbsoluteUri
        Else
            returnUrl = My.Resources.localisable.RegisterForTrialURL
        End If
        MainForm.OpenInBrowser(returnUrl)
    End Sub

#End Region

    Private Sub FindLicenceFileButton_Click(sender As Object, e As EventArgs) Handles FindLicenceFileButton.Click
        ' The dialog starts from the current field text. Cancelling leaves both the field and the
        ' selected option unchanged.
        Me.OpenFileDialog1.FileName = Me.FromFilenameFld.Text
        If Me.OpenFileDialog1.ShowDialog <> DialogResult.OK Then
            Exit Sub
        End If
        Me.FromFilenameFld.Text = Me.OpenFileDialog1.FileName
        ' Choosing a file also selects the file option, and its CheckedChanged enables the
        ' filename field.
        Me.FromFileRadioButton.Checked = True
    End Sub

    ''' <summary>
    ''' Just in case they prefer to click the label to switch to this option
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        Me.ShareExistingRadioButton.Checked = True
    End Sub
End Class
