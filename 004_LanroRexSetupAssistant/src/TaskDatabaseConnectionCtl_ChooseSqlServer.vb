' Lets the user pick a SQL Server instance from one of two tabs, local or network, each filled by
' enumerating servers through SMO. Load only starts a timer, whose first tick triggers the
' selected tab's first load. Switching tabs enumerates a tab only if it has not loaded yet.
' Per-tab loaded and loading flags gate re-entry and the Refresh button. OK stays enabled only
' while the active list is enabled and has a selection, and SelectedServer reads the chosen name
' from the active tab.
Option Explicit On

Imports Microsoft.SqlServer.Management.Smo

Friend Class TaskDatabaseConnectionCtl_ChooseSqlServer

#Region " DECLARATIONS "
    Private Const SEARCHING As String = "Searching..."

    ''' <summary>
    ''' These must match the page order in tctlServers, because every Select Case on SelectedIndex
    ''' picks the list by them.
    ''' </summary>
    Private Const TabIndex_Local As Integer = 0
    Private Const TabIndex_Network As Integer = 1

    ''' <summary>
    ''' Loaded marks a tab filled at least once, so returning to it does not re-enumerate. Loading
    ''' blocks a second enumeration while one runs and decides whether Refresh is enabled.
    ''' </summary>
    Private isLocalLoaded As Boolean = False
    Private isLocalLoading As Boolean = False
    Private isNetworkLoaded As Boolean = False
    Private isNetworkLoading As Boolean = False
#End Region

#Region " FORM EVENTS "
    Private Sub frmChooseSqlServer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The first enumeration runs in Timer1_Tick rather than here, so this handler returns
        ' before any enumeration starts.
        Timer1.Enabled = True
    End Sub
#End Region

#Region " COMMANDS "

#Region " Cancel/Ok "
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdOkEnableDisable()
        Select Case tctlServers.SelectedIndex
            Case TabIndex_Local
                ' A disabled list holds only placeholder or message text, so a selection in it
                ' never enables OK.
                cmdOk.Enabled = listLocal.Enabled And listLocal.SelectedIndices.Count > 0

            Case TabIndex_Network
                cmdOk.Enabled = listNetwork.Enabled And listNetwork.SelectedIndices.Count > 0
        End Select
    End Sub
#End Region

#Region " REFRESH "
    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click
        Select Case tctlServers.SelectedIndex
            Case TabIndex_Local
                StartRefreshLocal()

            Case TabIndex_Network
                StartRefreshNetwork()
        End Select
    End Sub
#End Region

#End Region

#Region " CONTROLS "

#Region " TAB "

    Private Sub tctlServers_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tctlServers.SelectedIndexChanged
        OnSelectedTabChanged()
    End Sub

    Private Sub OnSelectedTabChanged()
        Select Case tctlServers.SelectedIndex
            Case TabIndex_Local
                If Not isLocalLoaded Then
                    StartRefreshLocal()
                End If
                ' Enumeration runs synchronously, so Loading is normally back to False by this
                ' point unless the refresh threw.
                cmdRefresh.Enabled = Not isLocalLoading

            Case TabIndex_Network
                If Not isNetworkLoaded Then
                    StartRefreshNetwork()
                End If
                cmdRefresh.Enabled = Not isNetworkLoading
        End Select
        cmdOkEnableDisable()
    End Sub

#End Region

#Region " LOCAL SQL SERVERS LIST "
    Private Sub StartRefreshLocal()
        If Not isLocalLoading Then
            DoRefreshLocal()
        End If
    End Sub

    Private Sub DoRefreshLocal()
        isLocalLoading = True

        listLocal.Enabled = False
        listLocal.Items.Clear()
        listLocal.Items.Add(SEARCHING)
        ' Forces the placeholder to paint before the blocking enumeration call ties up the UI
        ' thread.
        listLocal.Refresh()

        Me.Cursor = Cursors.WaitCursor
        Dim data As DataTable = Nothing
        Try
            data = SmoApplication.EnumAvailableSqlServers(True)
        Catch
            isLocalLoading = False
            Me.Cursor = Cursors.Default
            cmdRefresh.Enabled = True
            Throw
        End Try
        listLocal.Items.Clear()
        Dim isLocalServer As Boolean
        Dim serverVersion As String
        For Each row As DataRow In data.Rows
            ' In SMO's result table column 0 is the server name, 4 the version and 5 the IsLocal
            ' flag; only local rows are kept here.
            isLocalServer = CBool(row(5))
            If isLocalServer Then
                If IsDBNull(row(4)) Then
                    serverVersion = "Unknown"
                Else
                    serverVersion = CStr(row(4))
                End If
                ' The name becomes the item text, which SelectedServer returns; the version goes
                ' in the second column, shown as "Unknown" when null.
                listLocal.Items.Add(row(0))
                listLocal.Items(listLocal.Items.Count - 1).SubItems.Add(serverVersion)
            End If
        Next
        If listLocal.Items.Count = 0 Then
            listLocal.Items.Add("No local servers found")
        End If

        ' Enabled depends on the total rows returned, not on how many local items were added.
        listLocal.Enabled = data.Rows.Count > 0
        cmdOkEnableDisable()

        isLocalLoaded = True
        isLocalLoading = False
        Me.Cursor = Cursors.Default
        cmdRefresh.Enabled = True
    End Sub

#End Region

#Region " NETWORK SQL SERVERS LIST "
    Private Sub StartRefreshNetwork()
        If Not isNetworkLoading Then
            DoRefreshNetwork()
        End If
    End Sub

    Private Sub DoRefreshNetwork()
        isNetworkLoading = True

        listNetwork.Enabled = False
        listNetwork.Items.Clear()
        listNetwork.Items.Add(SEARCHING)
        listNetwork.Refresh()

        Me.Cursor = Cursors.WaitCursor
        Dim data As DataTable = Nothing
        Try
            data = SmoApplication.EnumAvailableSqlServers(False)
        Catch
            isNetworkLoading = False
            Me.Cursor = Cursors.Default
            cmdRefresh.Enabled = True
            Throw
        End Try
        listNetwork.Items.Clear()
        Dim isLocalServer As Boolean
        Dim serverVersion As String
        For Each row As DataRow In data.Rows
            isLocalServer = CBool(row(5))
            If Not isLocalServer Then
                If IsDBNull(row(4)) Then
                    serverVersion = "Unknown"
                Else
                    serverVersion = CStr(row(4))
                End If
                listNetwork.Items.Add(row(0))
                listNetwork.Items(listNetwork.Items.Count - 1).SubItems.Add(serverVersion)
            End If
        Next
        ' Enabled is set before the message is added, so an empty result leaves the list disabled
        ' and the message cannot enable OK.
        listNetwork.Enabled = listNetwork.Items.Count > 0
        If listNetwork.Items.Count = 0 Then
            listNetwork.Items.Add("No network servers found")
        End If

        cmdOkEnableDisable()

        isNetworkLoaded = True
        isNetworkLoading = False
        Me.Cursor = Cursors.Default
        cmdRefresh.Enabled = True
    End Sub

#End Region

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Returns Nothing unless the active list is enabled and exactly one item is selected. Any tab
    ''' index other than the local one reads the network list.
    ''' </summary>
    Public ReadOnly Property SelectedServer() As String
        Get
            Dim list As ListView
            Select Case tctlServers.SelectedIndex
                Case TabIndex_Local
                    list = listLocal

                Case Else
                    list = listNetwork
            End Select

            If list.Enabled And (list.SelectedIndices.Count = 1) Then
                Return list.SelectedItems(0).Text
            End If

            Return Nothing
        End Get
    End Property

#End Region

    Private Sub listLocal_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listLocal.SelectedIndexChanged
        cmdOkEnableDisable()
    End Sub

    Private Sub listNetwork_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listNetwork.SelectedIndexChanged
        cmdOkEnableDisable()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' The timer is a one-shot: disabling it first ensures the initial load runs only once.
        Timer1.Enabled = False
        OnSelectedTabChanged()
    End Sub
End Class
