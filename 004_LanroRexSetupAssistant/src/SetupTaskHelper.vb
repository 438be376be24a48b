' Holds the setup task instances shared by the whole assistant, each created on first access and
' reused afterwards. OtherTasks builds the ordered check list once and wires in the dependencies.
' The licence, connection and upgrade objects handed to later tasks are the very ones in the list,
' and IISTask is reused rather than recreated. The summary task receives OtherTasks, and AllTasks
' puts it first and the end task last.
Imports System.Collections.Generic

Module SetupTaskHelper

#Region " Standard Tasks "
    Private _summaryTask As TaskInstallationSummary = Nothing

    Public ReadOnly Property SummaryTask() As TaskInstallationSummary
        Get
            If (_summaryTask Is Nothing) Then _summaryTask = New TaskInstallationSummary(OtherTasks)
            Return _summaryTask
        End Get
    End Property

    Private _iisTask As TaskIIS = Nothing

    Public ReadOnly Property IISTask() As TaskIIS
        Get
            If (_iisTask Is Nothing) Then _iisTask = New TaskIIS
            Return _iisTask
        End Get
    End Property

    Private _otherTasks As SetupTask() = Nothing

    Private ReadOnly Property OtherTasks() As SetupTask()
        Get
            If (_otherTasks Is Nothing) Then
                Dim tasks As New List(Of SetupTask)

                tasks.Add(New TaskOsVersion)
                tasks.Add(IISTask)
                tasks.Add(New TaskWebsite)
                tasks.Add(New TaskIISSecurity)

                Dim productLicence As New TaskProductLicence
                tasks.Add(productLicence)

                Dim databaseConnection As New TaskDatabaseConnection
                tasks.Add(databaseConnection)

                ' Takes the connection instance created just above, so its status comes from the
                ' same object that sits in the list.
                Dim databaseUpgrade As New TaskDatabaseUpgrade(databaseConnection)
                tasks.Add(databaseUpgrade)

                ' Activation reads the statuses of these two shared instances and is placed after
                ' both of them.
                tasks.Add(New TaskActivation(productLicence, databaseUpgrade))

                tasks.Add(New TaskEmailServer(databaseUpgrade))

                _otherTasks = tasks.ToArray
            End If

            Return _otherTasks
        End Get
    End Property

    Private _theend As TaskTheEnd = Nothing

    Friend ReadOnly Property EndTask() As TaskTheEnd
        Get
            If (_theend Is Nothing) Then _theend = New TaskTheEnd
            ' Reassigned on every read, not only on creation, so the end task always points at the
            ' current summary task.
            _theend.SummaryTask = SummaryTask
            Return _theend
        End Get
    End Property

    ''' <summary>
    ''' Only these two tasks are checked directly here, the summary task first.
    ''' </summary>
    Sub CheckAllStatuses()
        SummaryTask.CheckStatus()
        EndTask.CheckStatus()
    End Sub

    Private _allTasks As SetupTask() = Nothing

    Public ReadOnly Property AllTasks() As SetupTask()
        Get
            If (_allTasks Is Nothing) Then
                Dim tasks As New List(Of SetupTask)
                tasks.Add(SummaryTask)
                tasks.AddRange(OtherTasks)
                tasks.Add(EndTask)

                _allTasks = tasks.ToArray
            End If

            Return _allTasks
        End Get
    End Property

#End Region

End Module
