Option Strict Off
Option Explicit On

Imports SKSYSTEMINFOLib

''' <summary>
''' Lets the user pick a network statistics table and lists its rows, on demand or once a second.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ' If multiple requests are made at the same time
    ' (which can happen when the call takes longer than the timer interval)
    ' the operation will crash so not let this event be double-entered.
    Private m_bEntered As Boolean

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Populate the combo box with some
        ' task names and then select one in the list.

        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKAddressTranslationTable, "Address Translation Table Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKICMP, "ICMP Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKInterfaces, "Interfaces Table Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKIPAddressTable, "IP Address Table Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKIP, "IP Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKIPRoutingTable, "IP Routing Table Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKTCPConnectionTable, "TCP Connect Table Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKTCP, "TCP Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKUDPConnectionTable, "UDP Connect Table Info"))
        Combo1.Items.Add(New ComboItem(ISystemInfo.EISystemInfo.eSKUDP, "UDP Info"))

        ' With ten items, Count - 4 is index 6, which selects "TCP Connect Table Info".
        Combo1.SelectedIndex = Combo1.Items.Count - 4

        m_bEntered = False
    End Sub

    Private Sub Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Start.Click
        ' Run the selected network request but do not re-enter if already inside a method.
        PushStart()
    End Sub

    ''' <summary>
    ''' Fetches the selected table from the control and adds one list line per row.
    ''' </summary>
    Private Sub PushStart()
        Dim nStartRow As Long
        Dim nStartColumn As Long
        Dim nEndRow As Long
        Dim nEndColumn As Long
        Dim nColumn As Integer
        Dim nRow As Integer
        Dim sName As String
        Dim avarTable As Object
        Dim skResultSet As Integer
        Dim nTaskRequest As System.Int32

        ' Before beginning be sure the values are valid
        ' to avoid errors on methods before completing the
        ' initial population of the combobox for example

        ' Clear out the results
        ResultsLst.Items.Clear()

        avarTable = Nothing
        If (Combo1.SelectedItem Is Nothing) Then Exit Sub
        ' Every exit after the flag is set must clear it again, or all later requests are skipped.
        If (m_bEntered) Then Exit Sub
        ' Note that this procedure was entered
        m_bEntered = True
        ' Do something based on the selected combo item
        nTaskRequest = CType(Combo1.SelectedItem, ComboItem).ID

        Select Case nTaskRequest
            Case ISystemInfo.EISystemInfo.eSKAddressTranslationTable
                skResultSet = AxSKSystemInfo.GetAddressTranslationTableInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKICMP
                skResultSet = AxSKSystemInfo.GetIcmpInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKInterfaces
                skResultSet = AxSKSystemInfo.GetInterfacesTableInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKIPAddressTable
                skResultSet = AxSKSystemInfo.GetIpAddressTableInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKIP
                skResultSet = AxSKSystemInfo.GetIpInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKIPRoutingTable
                skResultSet = AxSKSystemInfo.GetIpRoutingTableInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKTCPConnectionTable
                skResultSet = AxSKSystemInfo.GetTcpConnectTableInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKTCP
                skResultSet = AxSKSystemInfo.GetTcpInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKUDPConnectionTable
                skResultSet = AxSKSystemInfo.GetUdpConnectTableInfo(avarTable)
            Case ISystemInfo.EISystemInfo.eSKUDP
                skResultSet = AxSKSystemInfo.GetUdpInfo(avarTable)
        End Select

        ' Unchecking the box also fires CheckedChanged, which disables the timer again and
        ' re-enables Start.
        If (skResultSet <> NRESULT.NR_OK) Then
            Timer1.Stop()
            ' Uncheck the auto refresh flag
            AutoRefreshCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
            ' Note not an error, but simply an empty returned data.
            ' In this particular simply don't display an empty window.
            ' Note that this method was exited to avoid recursion.
            m_bEntered = False
            Exit Sub
        End If

        ' The result is read as a two-dimensional array, rows on dimension 1 and columns on
        ' dimension 2. Its bounds are read rather than assumed, so any lower bound works.
        nStartRow = LBound(avarTable, 1)
        nEndRow = UBound(avarTable, 1)

        nStartColumn = LBound(avarTable, 2)
        nEndColumn = UBound(avarTable, 2)

        ' Loop through each row.
        For nRow = nStartRow To nEndRow
            ' Reset for each row so columns from the previous row are not carried over.
            sName = ""
            ' For this row build a string of each column.
            For nColumn = nStartColumn To nEndColumn
                ' Each column is prefixed by five spaces, so values "a" and "b" give "     a     b".
                sName = sName & "     " & avarTable(nRow, nColumn)
            Next
            ' Add the string to the list box
            ResultsLst.Items.Add(sName)
        Next

        ' Note that this method was exited to avoid recursion.
        m_bEntered = False
    End Sub

    ''' <summary>
    ''' Start is disabled while auto refresh runs, so manual and timed requests do not overlap.
    ''' </summary>
    Private Sub AutoRefreshCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoRefreshCheck.CheckedChanged
        Dim b As Boolean

        b = AutoRefreshCheck.Checked
        Timer1.Enabled = b

        If (b) Then
            Start.Enabled = False
        Else
            Start.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The designer sets a 1000 ms interval and starts both the timer and the check box enabled.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Run the selected network request but do not re-enter if already inside a method.
        PushStart()
    End Sub
End Class
