''' <summary>
''' Checks how DbConnectionSettings reads one DATABASE element into a key, a provider kind and a
''' process flag, each entry parsed from a fragment that DatabaseEntry wraps in a DATABASE root.
''' Without a TAG, index 0 is keyed default and index 3 db2, while a TAG wins outright. SQLOLEDB
''' maps to SQLCLIENT, Jet to ACCESS and anything else to None; a lowercase element name still
''' matches, and Process n turns processing off.
''' </summary>
Public Class ConfigurationTests

    Private Shared Function DatabaseEntry(ByVal body As String) As Xml.XmlNode
        Dim doc As New Xml.XmlDocument()
        doc.LoadXml("<DATABASE>" & body & "</DATABASE>")
        Return doc.DocumentElement
    End Function

    <Fact>
    Public Sub DatabaseEntryWithoutTagIsTheDefaultOrNumbered()
        Dim first As New DbConnectionSettings(0, DatabaseEntry("<NAME>Main</NAME><CONNECTION>Provider=SQLOLEDB.1;Initial Catalog=LanroRex</CONNECTION>"))
        Assert.Equal("default", first.Key)
        Assert.Equal(DbConnectionSettings.ProviderKind.SQLCLIENT, first.Provider)
        Assert.True(first.ProcessEnabled)

        Dim third As New DbConnectionSettings(3, DatabaseEntry("<connection>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=x.mdb</connection><Process>n</Process>"))
        Assert.Equal("db2", third.Key)
        Assert.Equal(DbConnectionSettings.ProviderKind.ACCESS, third.Provider)
        Assert.False(third.ProcessEnabled)

        Dim tagged As New DbConnectionSettings(1, DatabaseEntry("<TAG>test</TAG><CONNECTION>Provider=Other</CONNECTION>"))
        Assert.Equal("test", tagged.Key)
        Assert.Equal(DbConnectionSettings.ProviderKind.None, tagged.Provider)
    End Sub

End Class
