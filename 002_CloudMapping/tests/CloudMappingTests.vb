Imports System.Reflection
Imports Answer = System.Windows.Forms.DialogResult

''' <summary>
''' The jobs of frmCloudMapping, each through the form as the program builds it, on the SQL Server
''' stand-in and a fresh example, checking the cloud database afterwards.
''' </summary>
Public Class CloudMappingTests

    <Fact>
    Public Sub Load_OpensMasterTransactionAndCloudDatabases_WithEitherLogin()
        ' Every test begins this way. In the test host, RanInChild runs this same method in a
        ' child process, asserts that the child exited with 0, and returns True, so the host's
        ' body ends here. In the child it returns False and the body runs, with Access.nmi read
        ' beside the child program.
        If RanInChild(GetType(CloudMappingTests)) Then Return
        Dim settings = Path.Combine(Application.StartupPath, "Access.nmi")
        Dim given = File.ReadAllText(settings)
        Try
            ' S, a SQL login, and W, Windows authentication (any type but S).
            For Each loginType In {"S", "W"}
                ' The text changes only if the file holds "Login Type       :S" with exactly these
                ' spaces. Otherwise both passes run on the login as given. The Finally block
                ' writes the original text back even when an assertion fails.
                File.WriteAllText(settings, given.Replace("Login Type       :S", "Login Type       :" & loginType))
                Using example As New Example()
                    Assert.Equal("C01Admindb", example.Form.A_MasterName)
                    Assert.Equal("C01Trans", example.Form.A_tranName)
                    Assert.Equal(1, example.Form.ReturnDT("Select Name from sysobjects where Name = 'Softcontrol'").Rows.Count)
                    Assert.Equal(1, example.Form.ReturnDTTran("Select Name from sysobjects where Name = 'Saleshead'").Rows.Count)
                    ' ReturnNetDT reaches the cloud database. A fresh example holds no user tables
                    ' (Xtype 'U') there.
                    Assert.Equal(0, example.Form.ReturnNetDT("Select Name from sysobjects where Xtype = 'U'").Rows.Count)
                End Using
            Next
        Finally
            File.WriteAllText(settings, given)
        End Try
    End Sub

    <Fact>
    Public Sub MasterDbInsert_CreatesTablesWithKeysIdentityDefaultsAndCopiesData()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        ' The answers are given in the order the boxes appear. The first click uses three of them,
        ' the second click the other three. Any box beyond the queue is answered Cancel.
        Using example As New Example(), answers As New MessageBoxAnswers(Answer.Yes, Answer.Yes, Answer.OK, Answer.Yes, Answer.No, Answer.OK)
            example.Form.BtnMasterdbInsert.PerformClick()
            Assert.Equal(3, answers.Shown)
            Assert.Equal("dbmaster,items,itemstock,Softcontrol,tempnetorders", example.CloudTables())
            ' Each column is name|type|notnull|default|pk. The newlines from Rows are turned into
            ' commas. For example, Rate numeric(10,2) has default 0, Active has default 'Y', and
            ' ItemId is the only primary key column.
            Assert.Equal("ItemId|int identity|0||1,ItemName|nvarchar (100)|0||0,Rate|numeric(10,2)|0|0|0,Active|nvarchar (2)|0|'Y'|0",
                         example.Rows("cloud", "SELECT name, type, ""notnull"", dflt_value, pk FROM pragma_table_info('items')").Replace(ControlChars.Lf, ","))
            ' The key is checked by its constraint name, which must appear in the table's SQL and
            ' not just as a pk flag.
            Assert.Contains("constraint PK_items Primary key", example.Query("cloud", "SELECT sql FROM sqlite_master WHERE name = 'items'").Rows(0)(0).ToString())
            ' Bulk copy, and INSERT batches for the table over 1000 rows.
            example.AssertCopied("master", "items")
            example.AssertCopied("master", "itemstock")
            ' tempnetorders is created but no rows are copied into it.
            Assert.Equal("", example.Rows("cloud", "SELECT * FROM tempnetorders"))
            ' Again: the cloud has every table now, so none is listed or created.
            example.Form.BtnMasterdbInsert.PerformClick()
            Assert.Equal(6, answers.Shown)
            ' The second click lists no new table, because every master table is already in the
            ' cloud.
            Assert.Empty(example.Form.lstNewTable.Items)
        End Using
    End Sub

    <Fact>
    Public Sub TransactionDbInsert_CreatesAndFillsTheTransactionTables()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        ' Only three answers are queued, so any further box gets Cancel.
        Using example As New Example(), answers As New MessageBoxAnswers(Answer.Yes, Answer.Yes, Answer.OK)
            example.Form.btnTransdbInsert.PerformClick()
            ' CloudTables sorts without regard to case, so "customer" comes before "Exchange".
            Assert.Equal("customer,Exchange,itempurch,itemtag,outstanding,Sales,Saleshead", example.CloudTables())
            For Each table In {"customer", "Saleshead", "Sales", "itempurch"}
                example.AssertCopied("tran", table)
            Next
            ' Sales has a composite key of Entrefno and ItemId, named PK_sales.
            Assert.Contains("constraint PK_sales Primary key (Entrefno,ItemId)", example.Query("cloud", "SELECT sql FROM sqlite_master WHERE name = 'Sales'").Rows(0)(0).ToString())
            ' lower(type) makes the check ignore the letter case of type names. Entrefno is the
            ' only key column.
            Assert.Equal("Entrefno|int|1,Billdate|date|0,NetAmount|money|0,Remarks|ntext|0",
                         example.Rows("cloud", "SELECT name, lower(type), pk FROM pragma_table_info('Saleshead')").Replace(ControlChars.Lf, ","))
        End Using
    End Sub

    <Fact>
    Public Sub DropTable_DropsEveryCloudTable()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        Using example As New Example(), answers As New MessageBoxAnswers(Answer.Yes, Answer.No, Answer.OK, Answer.OK)
            example.Form.BtnMasterdbInsert.PerformClick()
            Assert.NotEqual("", example.CloudTables())
            example.Form.btnDropTable.PerformClick()
            ' Four boxes are shown in all, across both the insert and the drop.
            Assert.Equal(4, answers.Shown)
            Assert.Equal("", example.CloudTables())
        End Using
    End Sub

    <Fact>
    Public Sub SpInsert_CopiesTheProceduresOfBothDatabasesButNotCompare()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        Using example As New Example()
            ' Nothing answers message boxes in this test, so these clicks are expected to show
            ' none; a modal box would stay open.
            example.Form.BtnSP_Insert.PerformClick()
            example.Form.BtnspTransaction.PerformClick()
            Assert.Equal("spDaySales,spItemList", example.Rows("cloud", "SELECT name FROM sys_procedures ORDER BY name").Replace(ControlChars.Lf, ","))
            ' The cloud copy of each procedure must hold the same text as its source.
            Assert.Equal(example.Rows("master", "SELECT text FROM sys_procedures WHERE name = 'spItemList'"), example.Rows("cloud", "SELECT text FROM sys_procedures WHERE name = 'spItemList'"))
            Assert.Equal(example.Rows("tran", "SELECT text FROM sys_procedures"), example.Rows("cloud", "SELECT text FROM sys_procedures WHERE name = 'spDaySales'"))
            ' A second run drops each procedure before it creates it again.
            example.Form.BtnSP_Insert.PerformClick()
            ' sys_procedures keys on the name, so a second create without the drop would fail and
            ' the count would change.
            Assert.Equal("2", example.Rows("cloud", "SELECT count(*) FROM sys_procedures"))
        End Using
    End Sub

    <Fact>
    Public Sub DataInsertOnly_CopiesTheTransactionData()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        Using example As New Example(), answers As New MessageBoxAnswers(Answer.Yes, Answer.No, Answer.OK, Answer.Yes, Answer.OK)
            example.Form.btnTransdbInsert.PerformClick()
            ' The transaction insert creates Sales empty; Button1 fills it afterwards.
            Assert.Equal("", example.Rows("cloud", "SELECT * FROM Sales"))
            example.Form.Button1.PerformClick()
            Assert.Equal(5, answers.Shown)
            example.AssertCopied("tran", "Sales")
        End Using
    End Sub

    <Fact>
    Public Sub TableOnly_SpaceCopiesFromMasterAndF1FromTransaction()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        Using example As New Example(), answers As New MessageBoxAnswers(Answer.Yes, Answer.OK, Answer.Yes, Answer.No, Answer.OK, Answer.Yes, Answer.No, Answer.OK, Answer.Yes, Answer.No)
            ' Before the cloud has the table, Space shows why nothing was copied.
            example.Form.BtnTableOnly.PerformClick()
            example.Form.lstNewTable.SelectedItem = "items"
            PressKey(example.Form.lstNewTable, Keys.Space)
            ' By this point two boxes have been answered: the table-only click, then the Space
            ' press on a table the cloud does not hold yet.
            Assert.Equal(2, answers.Shown)
            example.Form.BtnMasterdbInsert.PerformClick()
            example.Form.btnTransdbInsert.PerformClick()
            example.Form.BtnTableOnly.PerformClick()
            ' Only these four master tables are listed; tempnetorders, which the master insert
            ' created, is not.
            Assert.Equal({"dbmaster", "items", "itemstock", "Softcontrol"}, example.Form.lstNewTable.Items.Cast(Of String)())
            example.Form.lstNewTable.SelectedItem = "items"
            PressKey(example.Form.lstNewTable, Keys.Space)
            example.AssertCopied("master", "items")
            example.Form.BtnTableOnly.PerformClick()
            example.Form.lstNewTable.SelectedItem = "Saleshead"
            PressKey(example.Form.lstNewTable, Keys.F1)
            example.AssertCopied("tran", "Saleshead")
        End Using
    End Sub

    <Fact>
    Public Sub Copy_CopiesTheSelectedTableWholeOrInGroupsOf500()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        ' items is copied whole, and itemstock in groups of 500. Seven boxes are shown across the
        ' three clicks.
        Using example As New Example(), answers As New MessageBoxAnswers(Answer.Yes, Answer.No, Answer.OK, Answer.Yes, Answer.Yes, Answer.OK, Answer.Yes)
            example.Form.BtnMasterdbInsert.PerformClick()
            example.Form.BtnTableOnly.PerformClick()
            example.Form.lstNewTable.SelectedItem = "items"
            example.Form.BtnCopyTableWise.PerformClick()
            example.AssertCopied("master", "items")
            example.Form.lstNewTable.SelectedItem = "itemstock"
            example.Form.BtnCopyTableWise.PerformClick()
            Assert.Equal(7, answers.Shown)
            example.AssertCopied("master", "itemstock")
        End Using
    End Sub

    <Fact>
    Public Sub OneDayTransfer_RunTwice_LeavesOneCopyOfTheDay()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        Using example As New Example(), answers As New MessageBoxAnswers(Answer.Yes, Answer.No, Answer.OK, Answer.OK, Answer.OK, Answer.No, Answer.OK, Answer.OK)
            example.Form.btnTransdbInsert.PerformClick()
            ' The date matches the rows dated 2026-12-01 in the example, so the day's rows can be
            ' compared with a WHERE on that date.
            example.Form.dtpDate.Value = New Date(2026, 12, 1)
            example.Form.BtnTransfer.PerformClick()
            ' A second transfer of the same day must replace the day's rows, not add to them. The
            ' comparisons below would fail on duplicate rows.
            example.Form.BtnTransfer.PerformClick()
            Assert.Equal(5, answers.Shown)
            For Each table In {"Sales", "Saleshead", "Exchange", "outstanding"}
                Assert.Equal(example.Rows("tran", "SELECT * FROM " & table & " WHERE Billdate = '2026-12-01' ORDER BY 1"), example.Rows("cloud", "SELECT * FROM " & table & " ORDER BY 1"))
            Next
            Assert.Equal(example.Rows("tran", "SELECT * FROM itemtag WHERE Trandate = '2026-12-01'"), example.Rows("cloud", "SELECT * FROM itemtag"))
            Assert.Equal(example.Rows("tran", "SELECT * FROM itempurch WHERE dcdate = '2026-12-01'"), example.Rows("cloud", "SELECT * FROM itempurch"))
            ' The customer rows in the cloud must equal exactly the source rows with Entrefno
            ' below 200.
            Assert.Equal(example.Rows("tran", "SELECT * FROM customer WHERE Entrefno < 200 ORDER BY 1"), example.Rows("cloud", "SELECT * FROM customer ORDER BY 1"))
            ' The cloud already holds the day's customer (F1 copied them all): the failed insert is
            ' shown before "Updated".
            example.Form.BtnTableOnly.PerformClick()
            example.Form.lstNewTable.SelectedItem = "customer"
            PressKey(example.Form.lstNewTable, Keys.F1)
            example.Form.dtpDate.Value = New Date(2026, 12, 2)
            example.Form.BtnTransfer.PerformClick()
            ' The F1 copy and the Dec 2 transfer add three boxes, bringing the total from 5 to 8.
            Assert.Equal(8, answers.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub Exit_EndsTheProgram()
        If RanInChild(GetType(CloudMappingTests)) Then Return
        Using example As New Example()
            example.Form.BtnExit.PerformClick()
            ' Reached only if the click returns without ending the child process.
            Assert.Fail("Exit did not end the program.")
        End Using
    End Sub

    ''' <summary>A key pressed on a control, through its KeyDown event as Windows Forms raises it.</summary>
    Private Shared Sub PressKey(ByVal control As Control, ByVal key As Keys)
        ' OnKeyDown is protected, so it is called through reflection. This raises the control's
        ' KeyDown handlers as a real key press would, with no need for a focused window.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {New KeyEventArgs(key)})
    End Sub
End Class
