''' <summary>
''' Whether Windows is a 64-bit system, as Windows reports it through the processor architecture of
''' the process (PROCESSOR_ARCHITECTURE) or, for a 32-bit process on 64-bit Windows, of the
''' system (PROCESSOR_ARCHITEW6432).
''' </summary>
Public Class ProcessorInfo

    Public Shared Function Is64BitOperatingSystem() As Boolean
        For Each variable As String In New String() {"PROCESSOR_ARCHITEW6432", "PROCESSOR_ARCHITECTURE"}
            Dim architecture As String = Environment.GetEnvironmentVariable(variable)
            If Not String.IsNullOrEmpty(architecture) Then
                If architecture.ToUpper = "AMD64" Or architecture.ToUpper = "IA64" Then Return True
            End If
        Next
        Return False
    End Function

End Class
