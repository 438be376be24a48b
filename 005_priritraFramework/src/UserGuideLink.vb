''' <summary>
''' Offers a user guide PDF as a file download: the base class gets a fixed title and the session,
''' and GetFilePath builds the path from the configured root and a per-contract folder.
''' </summary>
Friend NotInheritable Class UserGuideLink
    Inherits FileDownload
    ''' <summary>
    ''' Set in the constructor and placed unchanged as a folder name in the path.
    ''' </summary>
    Protected ContractFolder As String

    Public Sub New(ByVal docName As String, ByVal session As SessionContext)
        MyBase.New("LanroRex User Guide", session)
        Me.ContractFolder = docName

    End Sub

    Public Overrides Function GetFilePath() As String
        ' The constructor's docName becomes a folder under ConfigRootPath\LanroRex that holds
        ' UserGuide.PDF.
        Return priritra.Framework.ConfigurationManager.ConfigController.ConfigRootPath & "\LanroRex\" & Me.ContractFolder & "\UserGuide.PDF"
    End Function

End Class
