''' <summary>
''' Binds one cm_contract row, named by a single integer contract id, to a Contract2 node. The id is
''' passed to the base as a one-element argument array, and the base's hooks read it back from
''' Arguments(0) to build either an empty Contract2 or one filled from a data reader. The key name
''' is contract_id qualified through QualifyWithHash.
''' </summary>
Friend NotInheritable Class ContractRecord
    Inherits DataFieldBase

    Sub New(ByVal contractId As Integer, ByVal db As DbConnectionSettings, ByVal dataReader As IDataReader)
        MyBase.New(New Object() {contractId}, db, "cm_contract", dataReader)
    End Sub

    ''' <summary>
    ''' create a new contract element with the given id
    ''' </summary>
    Sub New(ByVal contractId As Integer, ByVal db As DbConnectionSettings)
        MyBase.New(New Object() {contractId}, db, "cm_contract")
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Dim contractId As Integer
        ' Arguments(0) holds the boxed contract id given to the constructor, so CInt converts it
        ' back without loss.
        contractId = CInt(Arguments(0))
        Return New Contract2(contractId, Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
        Dim contractId As Integer
        contractId = CInt(Me.Arguments(0))
        Return New Contract2(contractId, Connection, dataReader)
    End Function
    Public Overrides Function GetKeyName() As String
        Dim keyField As String
        keyField = DataNode.QualifyWithHash("cm_contract", "contract_id")
        Return keyField
    End Function

End Class
