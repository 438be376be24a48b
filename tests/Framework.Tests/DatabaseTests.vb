''' <summary>
''' Runs the data layer against databases that TestDatabase.Create builds from the schema files
''' under a given name. The tests check the seeded schema and a round trip in which DataPersister
''' writes a contract, ContractSearch reads it back and an audit row appears. They also cover the
''' SQL translation applied before statements reach SQLite, and show that a script split on ~ is
''' undone as a whole when one piece fails.
''' </summary>
Public Class DatabaseTests


    <Fact>
    Public Sub SchemaFilesMakeTheTablesAndSeedRows()
        Dim connection As String = TestDatabase.Create("Schema")
        ' The seed leaves exactly one DM_version row; COUNT(*) comes back as a Long, hence 1L
        ' rather than 1.
        Assert.Equal("04.03.00", Scalar(connection, "SELECT currentVersion FROM DM_version"))
        Assert.Equal(1L, Scalar(connection, "SELECT COUNT(*) FROM DM_version"))
        Assert.Equal(3L, Scalar(connection, "SELECT COUNT(*) FROM sec_group WHERE sec_group_id IN (1, 3, 7)"))
        Assert.Equal(9L, Scalar(connection, "SELECT COUNT(*) FROM wf_event_type"))
        ' The query asks for lowercase guest but the stored login is GUEST, so the match shows
        ' text comparison ignores case.
        Assert.Equal("GUEST", Scalar(connection, "SELECT login FROM sec_user WHERE login = 'guest'"))
        ' The audit view exists and is empty on a new database.
        Assert.Equal(0L, Scalar(connection, "SELECT COUNT(*) FROM vw_APP_audit"))
    End Sub

    <Fact>
    Public Sub ContractWrittenByDataPersisterIsReadBackByEntityList()
        Dim connection As String = TestDatabase.Create("Contract")
        Using cxn As New OleDbConnection(connection)
            cxn.Open()
            ' The contract type and the organisation are inserted first so the contract below can
            ' refer to type 1 and party 1 in business unit 7; OLE DB binds ? parameters by
            ' position, in the order they are added, not by name.
            Dim cmd As New OleDbCommand("INSERT INTO cm_contract_type (contract_type_id, contr_type_descr, bus_unit_id, master_contract, sub_contract) VALUES (?, ?, ?, 'N', 'N')", cxn)
            cmd.Parameters.AddWithValue("contract_type_id", 1)
            cmd.Parameters.AddWithValue("contr_type_descr", "Lease")
            cmd.Parameters.AddWithValue("bus_unit_id", 7)
            cmd.ExecuteNonQuery()
            Call New OleDbCommand("INSERT INTO co_organisation (organisation_id, name, active, bus_unit_id) VALUES (1, 'Acme', 'Y', 7)", cxn).ExecuteNonQuery()
        End Using
        Dim db As New DbConnectionSettings("default", "LanroRex", connection)

        Dim contract As New Contract2(1, db)
        contract.SetValue("title", "Office lease")
        contract.SetValue("contract_type_id", 1)
        contract.SetValue("bus_unit_id", 7)
        contract.SetValue("other_party_id", 1)
        Dim persister As New DataPersister(db, True, 1)
        persister.QueueEntry(contract, True)
        persister.SaveChanges()

        Dim contracts As New ContractSearch(1, db, EntityList.QualifyListName("Contracts"))
        ' The filter differs in case from the stored title, and the single match below shows the
        ' title comparison ignores case.
        contracts.FilterTitleEquals("office LEASE")
        contracts.Load()
        Assert.Equal(1, contracts.Count)
        Assert.Equal("Office lease", contracts(0).GetRecord().GetRawValue("title"))
        ' The save also wrote exactly one APP_audit row whose source is the cm_contract table.
        Assert.Equal(1L, Scalar(connection, "SELECT COUNT(*) FROM APP_audit WHERE audit_source = 'cm_contract'"))
    End Sub

    <Fact>
    Public Sub TranslatorChangesOnlyWhatSqliteLacks()
        Dim t As Func(Of String, String) = AddressOf OleDbSqlTranslator.Translate
        ' Both getDate() and Now() become SQLite's local current time, in a select list or as a
        ' column default.
        Assert.Equal("SELECT datetime('now','localtime'), datetime('now','localtime') FROM t", t("SELECT getDate(), Now() FROM t"))
        Assert.Equal("CREATE TABLE t (d DATETIME DEFAULT (datetime('now','localtime')))", t("CREATE TABLE t (d DATETIME DEFAULT getDate())"))
        ' CONVERT with style 112 (yyyymmdd) or 120 (yyyy-mm-dd hh:mi:ss) and the #m/d/yyyy hh:mm#
        ' literal all become quoted yyyy-MM-dd HH:mm:ss text; the # literal has no seconds, so :00
        ' is added.
        Assert.Equal("SELECT '2024-03-05 00:00:00', '2024-03-05 14:07:09', '2024-03-05 14:07:00'", t("SELECT CONVERT(datetime,'20240305',112), CONVERT(datetime,'2024-03-05 14:07:09',120), #3/5/2024 14:07#"))
        ' TOP n moves out of the select list to a LIMIT n placed after ORDER BY.
        Assert.Equal("SELECT DISTINCT a FROM t ORDER BY a LIMIT 5", t("SELECT DISTINCT TOP 5 a FROM t ORDER BY a"))
        Assert.Equal("SELECT sqlite_version(), '', 'SQLite', '" & Environment.UserName & "'", t("SELECT SERVERPROPERTY('productversion'), SERVERPROPERTY('productlevel'), SERVERPROPERTY('edition'), SYSTEM_USER"))
        ' The N prefix is dropped and a space is put between 5 and AND outside quotes, while the
        ' quoted text, getDate included, is left as written.
        Assert.Equal("SELECT 'x' FROM t WHERE a=5 AND b='5AND getDate()'", t("SELECT N'x' FROM t WHERE a=5AND b='5AND getDate()'"))
        ' IDENTITY turns the column into an AUTOINCREMENT primary key, the MAX types become TEXT
        ' and BLOB, and text columns gain COLLATE NOCASE, which is where the case-blind
        ' comparisons come from.
        Assert.Equal("CREATE TABLE t (id INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT, a TEXT COLLATE NOCASE, b BLOB, c CHAR(1) COLLATE NOCASE)", t("CREATE TABLE t (id INT NOT NULL IDENTITY(1,1), a VARCHAR(MAX), b VARBINARY(MAX), c CHAR(1))"))
        Assert.Equal("ALTER TABLE t ADD d VARCHAR(10) COLLATE NOCASE", t("ALTER TABLE t ADD d VARCHAR(10)"))
        ' A primary key constraint becomes a unique index of the same name; dropping the CLUSTERED
        ' or NONCLUSTERED word leaves the double space seen in the next case.
        Assert.Equal("CREATE UNIQUE INDEX PK_t ON t (id)", t("ALTER TABLE t ADD CONSTRAINT PK_t PRIMARY KEY CLUSTERED (id)"))
        Assert.Equal("CREATE  INDEX IX_a ON t (a)", t("CREATE NONCLUSTERED INDEX IX_a ON t (a)"))
        ' Dropping a constraint and both DROP INDEX forms reduce to DROP INDEX with the bare index
        ' name and a semicolon.
        Assert.Equal("DROP INDEX PK_t;", t("ALTER TABLE t DROP CONSTRAINT PK_t"))
        Assert.Equal("DROP INDEX IX_a;", t("DROP INDEX t.IX_a"))
        Assert.Equal("DROP INDEX IX_a;", t("DROP INDEX IX_a ON t"))
        ' Both sp_rename forms become RENAME COLUMN, taking the table and old column from the
        ' dotted name.
        Assert.Equal("ALTER TABLE t RENAME COLUMN a TO b", t("sp_rename 't.a', 'b', 'COLUMN'"))
        Assert.Equal("ALTER TABLE t RENAME COLUMN a TO b", t("sp_rename 't.a TO b VARCHAR(10)'"))
        ' Statements with no SQLite counterpart, and text that is only comments, translate to an
        ' empty string.
        Assert.Equal("", t("ALTER TABLE t ALTER COLUMN a VARCHAR(20)"))
        Assert.Equal("", t("exec sp_addextendedproperty N'MS_Description', N'x',N'user',N'dbo',N'table',N't'"))
        Assert.Equal("", t("CREATE PROCEDURE prc_t_create @a INT AS INSERT INTO t (a) VALUES (@a)"))
        Assert.Equal("", t("/* only a comment */ -- and another"))
        ' CSTR and LEN are SQLite functions the stand-in adds; text compares ignore case
        Assert.Equal("12|2|1", Scalar(TestDatabase.Create("Translator"), "SELECT CSTR(12) || '|' || LEN('ab  ') || '|' || COUNT(*) FROM sec_user WHERE login = 'Guest'"))
    End Sub

    <Fact>
    Public Sub FailingPieceRollsTheScriptBack()
        Dim connection As String = TestDatabase.Create("Rollback")
        Dim message As String = ""
        ' The DELETE runs first and succeeds, then the INSERT fails; the call returns False and
        ' the message names the missing table.
        Assert.False(TestDatabase.ApplyScript("DELETE FROM DM_version~INSERT INTO no_such_table VALUES (1)", connection, message))
        Assert.Contains("no_such_table", message)
        ' The DM_version row is still there, so the DELETE was undone along with the failing
        ' piece.
        Assert.Equal(1L, Scalar(connection, "SELECT COUNT(*) FROM DM_version"))
    End Sub

End Class
