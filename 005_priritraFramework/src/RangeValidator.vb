''' <summary>
''' Checks that a numeric field on a data node falls within limits and builds the failure message.
''' The constructor names the field to check and the optional fields that hold the minimum and the
''' maximum. CanDelete reads those limit fields from the node on every call, compares the value and
''' records the limit text. GetDeleteMessage later formats that text, so the message reflects the
''' limits of the most recent check.
''' </summary>
Friend NotInheritable Class RangeValidator

    Inherits SqlEntityBase

#Region "Class level properties"

    ' Error messages
    Public RangeMessage As String = "'{0}' must be between {1} and {2}"

    Public MinimumMessage As String = "'{0}' must be {1} or higher"

    ''' <summary>
    ''' {2} is the maximum text, because GetDeleteMessage always passes the minimum text as {1} and
    ''' the maximum text as {2}.
    ''' </summary>
    Public MaximumMessage As String = "'{0}' may not be higher than {2}"

    ' The limit defines for the class
    Private _minimum As Nullable(Of Decimal)

    Private _maximum As Nullable(Of Decimal)

    Private _minimumField As String

    Private _maximumField As String

    Private _minimumText As String

    Private _maximumText As String

#End Region

#Region "Constructors"

    Public DisplayNameOverride As String = Nothing
    Public ValueRule As ValueResolver

    Public Sub New(ByVal a As DataNode, ByVal b As String, ByVal c As String, ByVal d As String)

        MyBase.New(a)

        Me.Values = New System.Collections.ArrayList(1)

        ' Values(0) holds the name of the field being checked; CanDelete reads it back by index.
        Me.Values.Add(b)
        ' Set defaulted limits 
        Me._minimum = New Nullable(Of Decimal)()
        Me._minimumField = c
        Me._maximum = New Nullable(Of Decimal)()
        Me._maximumField = d

    End Sub

    Public Overrides Function CanDelete(ByVal a As DataNode, ByVal b As ItemCollection, ByVal c As System.Data.OleDb.OleDbConnection, ByVal d As System.Data.OleDb.OleDbTransaction) As Boolean

        ' Initially valid
        Dim e As Boolean = True

        ' A limit field overrides the stored minimum on each call. If the field parses to no
        ' value, HasValue is False and that bound is skipped in this check.
        If Not String.IsNullOrEmpty(Me._minimumField) Then
            Me._minimum = a.ParseNullableDecimal(Me._minimumField)
            Me._minimumText = a.ResolveName(Me._minimumField)
        ElseIf Me._minimum.HasValue Then
            ' ToString representation for messages
            Me._minimumText = Me._minimum.ToString
        End If

        If Not String.IsNullOrEmpty(Me._maximumField) Then
            ' Set the local variable to match the limit
            Me._maximum = a.ParseNullableDecimal(Me._maximumField)
            Me._maximumText = a.ResolveName(Me._maximumField)
        Else
            If Me._maximum.HasValue Then
                Me._maximumText = Me._maximum.ToString
            End If
        End If

        ' -----------------------------------------------------------------------------------
        ' Get reference to the ctrl that raised the method to this custom class
        If a.HasValue(Me.Values(0).ToString()) Then

            ' Get the numeric value 
            Dim n As Nullable(Of Decimal) = a.ParseNullableDecimal(Me.Values(0).ToString())

            ' does the value have one ? 
            If n Is Nothing Then
                ' A value that is present but does not parse to a number passes the check.
                Return e
            End If

            ' Access the numeric value
            Dim v As Decimal = n.Value

            ' Is there a range specified ?
            If Me._minimum.HasValue And Me._maximum.HasValue Then

                ' .... Range required ( lower and upper limit)
                Dim bminimum As Nullable(Of Boolean) = v < Me._minimum
                Dim bmaximum As Nullable(Of Boolean) = v > Me._maximum

                ' Both nullables hold values here, so Or yields a plain True or False. Example: a
                ' value of 12 with limits 0 and 10 makes bmaximum True, so the check fails and
                ' returns False.
                If bminimum Or bmaximum Then
                    e = False
                    Me.AddEntry(b)
                End If

            ElseIf Me._minimum.HasValue Then

                ' ... A minimum threshold ( lower limit ) required
                Dim b1 As Nullable(Of Boolean) = v < Me._minimum
                If b1 Then
                    e = False
                    Me.AddEntry(b)
                End If

            ElseIf Me._maximum.HasValue Then

                ' .... A maximum threshold ( upper limit )
                Dim b2 As Nullable(Of Boolean) = v > Me._maximum
                If b2 Then
                    e = False
                    Me.AddEntry(b)
                End If

            End If

        End If

        ' Still True when the field has no value, when no limit has a value, or when the value
        ' lies within the limits.
        Return e
    End Function
#End Region

    Public Overrides Function GetDeleteMessage() As String

        Dim c As String

        ' When neither limit has a value, the maximum message is chosen.
        If Me._minimum.HasValue And Me._maximum.HasValue Then
            c = Me.RangeMessage
        Else
            If Me._minimum.HasValue Then
                c = Me.MinimumMessage
            Else
                c = Me.MaximumMessage
            End If
        End If

        ' Switch between label and DisplayName
        If Me.DisplayNameOverride Is Nothing Then
            ' Example: the label Quantity with limits 1 and 10 gives 'Quantity' must be between 1
            ' and 10.
            Return String.Format(c, Me.Context.GetSourceTag(), Me._minimumText, Me._maximumText)
        Else
            Return String.Format(c, Me.Context.ResolveName(Me.DisplayNameOverride), Me._minimumText, Me._maximumText)
        End If
    End Function
End Class
