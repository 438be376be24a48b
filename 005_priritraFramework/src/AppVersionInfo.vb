Imports priritra.Framework.ApplicationManager


''' <summary>
''' Fixed version values are supplied by overriding AppVersion members, and NotInheritable stops any
''' further overriding.
''' </summary>
Friend NotInheritable Class AppVersionInfo
    Inherits AppVersion

#Region " Constants "

    ''' <summary>
    ''' These version parts are reported through AppVersion; together they read 4.3.12.
    ''' </summary>
    Protected Overloads Overrides Function majorVersionNumber() As Integer
        Return 4
    End Function

    Protected Overloads Overrides Function minorEnhancementNumber() As Integer
        Return 3
    End Function

    Protected Overloads Overrides Function maintenanceReleaseNumber() As Integer
        Return 12
    End Function

    ''' <summary>
    ''' DateSerial gives a date at midnight, with no time-of-day part.
    ''' </summary>
    Protected Overloads Overrides Function versionReleaseDate() As Date
        Return DateSerial(2010, 10, 28)
    End Function

    ''' <summary>
    ''' Unlike the other overrides this one is Public, so callers outside the class hierarchy can
    ''' read the status.
    ''' </summary>
    Public Overloads Overrides Function versionStatus() As AppVersion.versionStatusType
        Return AppVersion.versionStatusType.General
    End Function

#End Region


End Class
