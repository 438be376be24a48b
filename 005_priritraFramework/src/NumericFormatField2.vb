''' <summary>
''' Builds a numeric format string from a digit length, a decimal count and a grouping flag.
''' GetFormat replaces a length outside 1 to 24 with 24 and a negative decimal count with 0, and
''' cuts decimals so length plus decimals is at most 24. Integer digits are length minus decimals,
''' plus one separator for every three digits after the first, and that many characters are taken
''' from the right of the grouped mask. Example: length 7 with 2 decimals gives 5 digits, 1
''' separator and "##,##0.00", or "####0.00" without grouping. When decimals reach the length, the
''' whole mask is used.
''' </summary>
Friend Class NumericFormatField2
    Inherits NumericField

    Private mLength As Integer
    Private mDecimals As Integer
    Private mUseGrouping As Boolean
    Private mSuffix As String
    Private mPrefix As String

    Public Sub New(ByVal aName As String, ByVal aLength As Integer, ByVal aDecimals As Integer, ByVal aUseGrouping As Boolean)
        MyBase.New(aName)
        mLength = aLength
        mDecimals = aDecimals
        mUseGrouping = aUseGrouping
        mSuffix = mSuffix
        mPrefix = ""
    End Sub

    Public Sub New(ByVal aName As String, ByVal aLength As Integer, ByVal aDecimals As Integer, ByVal aUseGrouping As Boolean, ByVal aSuffix As String)
        MyBase.New(aName)
        mLength = aLength
        mDecimals = aDecimals
        mUseGrouping = aUseGrouping
        mSuffix = aSuffix
        mPrefix = mPrefix
    End Sub

    Public Overrides Function GetFormat() As String
        Dim lTotal As Integer
        Dim lDecimals As Integer
        Dim lMask As String = "###,###,###,###,###,###,###,##0"
        Dim lSb As New System.Text.StringBuilder(30)
        Dim lResult As String
        Dim lSeparators As Integer
        Dim lDigits As Integer
        Dim lLength As Integer

        lLength = mLength
        If mLength > 24 Or mLength <= 0 Then
            lLength = 24
        End If
        lDecimals = mDecimals
        If mDecimals < 0 Then
            lDecimals = 0
        ElseIf lLength + lDecimals > 24 Then
            lDecimals = 24 - lLength
        End If
        lDigits = lLength - lDecimals
        lSeparators = CInt(Fix((lDigits - 1) / 3))
        lTotal = lDigits + lSeparators
        If lTotal <= 0 Or lTotal > lMask.Length Then
            lSb.Append(lMask)
        Else
            lSb.Append(Right(lMask, lTotal))
        End If
        If lDecimals > 0 Then
            lSb.Append(".")
            lSb.Append(New String("0"c, lDecimals))
        End If
        If mUseGrouping Then
            lResult = lSb.ToString()
        Else
            lResult = lSb.ToString().Replace(",", "")
        End If
        Return lResult
    End Function
End Class
