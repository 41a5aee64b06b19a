''' <summary>
''' The jobs of the one window, driven as a user drives them. One class, so that one thread
''' drives Windows Forms.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Reads the result list back as strings; each row the form writes is one string.
    ''' </summary>
    Private Shared Function Lines(ByVal form As Form1) As String()
        Return CType(form.Controls("ResultsLst"), ListBox).Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>Chooses a table by its text and presses Start.</summary>
    Private Shared Function List(ByVal form As Form1, ByVal table As String) As String()
        ' FindStringExact gives -1 when no item has exactly this text, which leaves the combo with
        ' nothing selected.
        Dim combo = CType(form.Controls("Combo1"), ComboBox)
        combo.SelectedIndex = combo.FindStringExact(table)
        ' PerformClick does nothing while Start is disabled, so callers turn auto-refresh off
        ' first.
        CType(form.Controls("Start"), Button).PerformClick()
        Return Lines(form)
    End Function

    ''' <summary>Pumps events for up to the given time, until the port shows up in the list.</summary>
    Private Shared Function ShowsUp(ByVal form As Form1, ByVal port As Integer, ByVal seconds As Integer) As Boolean
        ' Application.DoEvents lets the form's timer ticks run on this thread between the checks,
        ' which come every 50 ms.
        Dim until = Date.Now.AddSeconds(seconds)
        While Date.Now < until
            Application.DoEvents()
            ' The five blanks on both sides keep a port from matching inside a longer number: port
            ' 80 won't match a row holding 8080.
            If Lines(form).Any(Function(l) l.Contains("     " & port & "     ")) Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return False
    End Function

    Private Shared Function Listen() As TcpListener
        ' Port 0 lets the system pick a free port, which callers read back from LocalEndpoint.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Return listener
    End Function

    <Fact>
    Public Sub StartsWithTenTablesAndAutoRefresh()
        Using form As New Form1()
            form.Show()
            Dim combo = CType(form.Controls("Combo1"), ComboBox)
            Assert.Equal({"Address Translation Table Info", "ICMP Info", "Interfaces Table Info", "IP Address Table Info",
                          "IP Info", "IP Routing Table Info", "TCP Connect Table Info", "TCP Info",
                          "UDP Connect Table Info", "UDP Info"}, combo.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
            Assert.Equal("TCP Connect Table Info", combo.SelectedItem.ToString())
            Assert.True(CType(form.Controls("AutoRefreshCheck"), CheckBox).Checked)
            Assert.False(form.Controls("Start").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ListsTheChosenTableOnStart()
        ' The listener opens before the form, so the TCP table must already hold it when Start is
        ' pressed.
        Dim listener = Listen()
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0)), form As New Form1()
            form.Show()
            CType(form.Controls("AutoRefreshCheck"), CheckBox).Checked = False
            Dim tcpPort = CType(listener.LocalEndpoint, IPEndPoint).Port
            Assert.Contains(List(form, "TCP Connect Table Info"), Function(l) l.StartsWith("     127.0.0.1     " & tcpPort & "     "))
            Dim udpPort = CType(udp.Client.LocalEndPoint, IPEndPoint).Port
            ' A UDP row ends at the port with no trailing blanks, so it is matched as a whole
            ' line.
            Assert.Contains("     127.0.0.1     " & udpPort, List(form, "UDP Connect Table Info"))
            Assert.Contains(List(form, "IP Address Table Info"), Function(l) l.StartsWith("     127.0.0.1     "))
            ' These tables depend on the machine, so they are only checked for having rows.
            For Each table In {"ICMP Info", "Interfaces Table Info", "IP Info", "IP Routing Table Info", "TCP Info", "UDP Info"}
                Assert.NotEmpty(List(form, table))
            Next
        End Using
        listener.Stop()
    End Sub

    <Fact>
    Public Sub RefreshesOnceASecondWhileChecked()
        Using form As New Form1()
            form.Show()
            Dim check = CType(form.Controls("AutoRefreshCheck"), CheckBox)
            ' Switching off then on makes CheckedChanged fire; setting True while already checked
            ' raises nothing.
            check.Checked = False
            check.Checked = True
            Assert.False(form.Controls("Start").Enabled)
            ' This port opens after the first listing, so it can only show up through a timed
            ' refresh.
            Dim listener = Listen()
            Assert.True(ShowsUp(form, CType(listener.LocalEndpoint, IPEndPoint).Port, 5))
            check.Checked = False
            Assert.True(form.Controls("Start").Enabled)
            Dim later = Listen()
            ' The port stays absent for three seconds, showing that unchecking stopped the
            ' refreshes.
            Assert.False(ShowsUp(form, CType(later.LocalEndpoint, IPEndPoint).Port, 3))
            listener.Stop()
            later.Stop()
        End Using
    End Sub
End Class
