''' <summary>
''' Reference data entity for a text type, e.g. letter, phone call
''' </summary>
Friend NotInheritable Class TextTypeRecord
    Inherits DataFieldBase

    ''' <summary>
    ''' Populates this record with values loaded from the DB.
    ''' </summary>
    ''' <param name="aDR">A record retrieved from the DB.</param>
    Public Sub New(ByVal aConnection As DbConnectionSettings, ByVal aDR As IDataReader)
        ' Bound to the cm_text_type table by its plain name.
        MyBase.New(aConnection, "cm_text_type", aDR)
    End Sub

    ''' <summary>
    ''' Populates this record as a new record.
    ''' </summary>
    Public Sub New(ByVal aConnection As DbConnectionSettings)
        MyBase.New(aConnection, "cm_text_type")
    End Sub

    ''' <summary>
    ''' New rows and loaded rows both produce UserDefinedTextField, so keep this override and
    ''' CreateRecord in step.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New UserDefinedTextField(Me.Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal aDR As IDataReader) As DataNode
        Return New UserDefinedTextField(Connection, aDR)
    End Function

    ''' <summary>
    ''' Returns the primary key of the dataset.
    ''' </summary>
    ''' <returns>Primary key.</returns>
    Public Overrides Function GetKeyName() As String
        ' The key is qualified with a hash, unlike the plain table name passed to the base
        ' constructor.
        Return DataNode.QualifyWithHash("cm_text_type", "text_type_id")
    End Function

End Class
