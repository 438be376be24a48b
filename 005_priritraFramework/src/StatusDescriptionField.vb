''' <summary>
''' Looks up the description of a status type for a stored number.
''' </summary>
Friend NotInheritable Class StatusDescriptionField
    Inherits CachedLookup

#Region "Fields"
    ''' <summary>
    ''' Unqualified column name used to match the code in cm_status_type. The constructor also uses
    ''' it to build the qualified name given to the base class.
    ''' </summary>
    Protected _lookupField As String
#End Region

#Region "Constructors"

    Public Sub New(ByVal strCodeListTable As String, ByVal strTextField As String)
        MyBase.New(DataNode.QualifyWithHash(strCodeListTable, strTextField), True)
        _lookupField = strTextField
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reads the cm_status_type row whose lookup column equals the code converted to Integer. It
    ''' returns that record's GetSourceName, or an empty string when no row matches. A code that
    ''' cannot be converted makes CInt throw.
    ''' </summary>
    Protected Overrides Function ResolveValue(ByVal oCode As Object, ByVal tclNode As DataNode) As String
        Dim strDescription As String
        Dim dtrStatus As System.Data.IDataReader
        Dim qryStatus As New QueryBuilder(tclNode.Owner)
        dtrStatus = qryStatus.ReadByNumber("cm_status_type", _lookupField, CInt(oCode))
        strDescription = ""
        If dtrStatus.Read() Then
            Dim objStatus As New StatusTypeRecord(tclNode.Owner, dtrStatus)
            strDescription = objStatus.GetSourceName()
        End If
        ' The reader is closed whether or not a row was found, before the description is returned.
        dtrStatus.Close()
        Return strDescription
    End Function
#End Region
End Class
