' Builds display and database version strings and a release date from the version parts that a
' subclass supplies. The subclass overrides the status, the number parts and the release date, and
' the public methods read those overrides on every call.
Namespace ApplicationManager

    Public MustInherit Class AppVersion

        Public Enum versionStatusType As Integer
            Alpha = 0
            Beta = 1
            General = 2
        End Enum

        Public MustOverride Function versionStatus() As versionStatusType
        Protected MustOverride Function majorVersionNumber() As Integer
        Protected MustOverride Function minorEnhancementNumber() As Integer
        Protected MustOverride Function maintenanceReleaseNumber() As Integer
        Protected MustOverride Function versionReleaseDate() As DateTime

        Public Function version() As String
            ' Major and minor numbers are zero-padded to two digits, and the maintenance number to
            ' at least two. For example 3, 7 and 12 give "03.07.12", and 123 as the maintenance
            ' number gives "03.07.123".
            Dim result As String = majorVersionNumber().ToString("00") & "." & minorEnhancementNumber().ToString("00") & "." & maintenanceReleaseNumber().ToString("###00")
            Select Case versionStatus()
                Case versionStatusType.Alpha
                    result &= "a"
                Case versionStatusType.Beta
                    result &= "b"
                ' General releases get no suffix, so a General 3.7.12 reads "03.07.12" while an
                ' Alpha reads "03.07.12a".
                Case versionStatusType.General
            End Select
            Return result
        End Function

        Public Function ActivationVersion() As String
            Return Me.version()
        End Function

        Public Function RequiredDatabaseVersion() As String
            ' Drops the maintenance number and the status suffix, so every release of 3.7 requires
            ' database "03.07.00".
            Dim result As String = majorVersionNumber().ToString("00") & "." & minorEnhancementNumber().ToString("00") & ".00"
            Return result
        End Function

        Public Function dateReleased() As DateTime
            Dim released As DateTime = versionReleaseDate()
            ' DateSerial rebuilds the date from year, month and day only, so any time of day in
            ' the override is discarded.
            released = DateSerial(released.Year, released.Month, released.Day)
            Return released
        End Function

    End Class

End Namespace
