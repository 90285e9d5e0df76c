' Copies tables, rows and stored procedures from a company's local SQL Server databases into a
' remote SQL Server database. On load, dbConnection reads Access.nmi and opens conmaster on the
' company's Admindb. It looks up today's transaction database in dbmaster and opens contran, then
' reads the remote server settings from Softcontrol and opens NetCon. The buttons list local
' objects, create the missing ones remotely through TableCreate/TableString or spCreate/spString,
' and refill remote tables through DataAdd, bulk copy or batched INSERT text. Most methods share
' the form-level sql, ComDT and comDA fields, so any helper they call may overwrite those fields.
Imports System.Data.SqlClient
Imports System.IO
Public Class frmCloudMapping
    ''' <summary>
    ''' These settings are filled by dbConnection from the first eight lines of Access.nmi, in this
    ''' order, each taken from its 19th character onward.
    ''' </summary>
    Public strCompid As String
    Public StrCompName As String
    Public dbServer As String
    Public dbpath As String
    Public dbpwd As String
    Public dbuserid As String
    Public dbLoginType As String
    Public dbInd As String
    ''' <summary>
    ''' A_MasterName is the company id followed by "Admindb". A_tranName is the dbmaster entry whose
    ''' date range covers today; it stays empty when no entry matches, and contran is then never
    ''' opened.
    ''' </summary>
    Public A_MasterName As String
    Public A_tranName As String
    ''' <summary>
    ''' Holds each connection string in turn while dbConnection builds the three connections.
    ''' </summary>
    Private strcn As String
    ''' <summary>
    ''' conmaster reaches the local Admindb, contran reaches the local transaction database and
    ''' NetCon reaches the remote database. ReturnDT, ReturnDTTran and ReturnNetDT each read through
    ''' one of them.
    ''' </summary>
    Dim conmaster As New SqlConnection
    Dim contran As New SqlConnection
    Dim NetCon As New SqlConnection
    ''' <summary>
    ''' Shared working objects reassigned by nearly every method. A value left here by one call must
    ''' not be relied on after calling another method.
    ''' </summary>
    Dim comDA As New SqlDataAdapter
    Dim ComDT As New DataTable
    Dim sql As String

    ''' <summary>
    ''' Lists the Admindb user tables that are not yet in the remote database, then asks separately
    ''' before creating them and before copying data.
    ''' </summary>
    Private Sub BtnMasterdbInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMasterdbInsert.Click
        lstNewTable.Items.Clear()
        ' The "not like 'temp%'" filter also drops names starting with tempnet, so the second
        ' query below adds those back to the list.
        sql = "Select Name from sysobjects where Xtype = 'u' and Name not like 'temp%'"
        Dim dt As DataTable = ReturnDT(sql)
        For i = 0 To dt.Rows.Count - 1
            If CloudTablecheck(dt.Rows(i)("name").ToString) = False Then
                lstNewTable.Items.Add(dt.Rows(i)("name").ToString)
            End If
        Next

        sql = "Select Name from sysobjects where Xtype = 'u' and Name like 'tempnet%'"
        dt = ReturnDT(sql)
        For i = 0 To dt.Rows.Count - 1
            If CloudTablecheck(dt.Rows(i)("name").ToString) = False Then
                lstNewTable.Items.Add(dt.Rows(i)("name").ToString)
            End If
        Next

        ' TableCreate creates only the listed (missing) tables, while DataAdd truncates and
        ' refills every non-temp table of the database, including ones that already existed
        ' remotely.
        If MsgBox("Master db Create?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            TableCreate(A_MasterName)
        End If
        If MsgBox("data insert?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            DataAdd(A_MasterName)
        End If

        MsgBox("completed", MsgBoxStyle.OkOnly)
    End Sub
    ''' <summary>
    ''' Returns True when the remote database (NetCon) has a user table with this exact name. It
    ''' overwrites the shared ComDT and comDA.
    ''' </summary>
    Function CloudTablecheck(ByVal TableName As String) As Boolean
        ComDT = New DataTable
        sql = "Select 1 from sysobjects where Name = @TableName and Xtype= 'U'"
        Dim com As New SqlCommand(sql, NetCon)
        com.Parameters.AddWithValue("@TableName", TableName)
        comDA = New SqlDataAdapter(com)
        comDA.Fill(ComDT)
        If ComDT.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Must run before any other method, because every read goes through the connections opened
    ''' here. conmaster has to be open before the dbmaster and Softcontrol queries, since ReturnDT
    ''' and GetSoftControl use it, and NetCon is opened last from the settings those queries return.
    ''' </summary>
    Public Sub dbConnection()
        Dim infile As New FileStream(Application.StartupPath + "\Access.nmi", FileMode.Open)
        Dim strm As New StreamReader(infile)
        strm.BaseStream.Seek(0, SeekOrigin.Begin)
        ' Mid(..., 19) keeps everything after an 18-character label; a line of 18 characters or
        ' fewer yields an empty string.
        strCompid = Mid(strm.ReadLine(), 19)
        StrCompName = Mid(strm.ReadLine(), 19)
        dbServer = Mid(strm.ReadLine(), 19)
        dbpath = Mid(strm.ReadLine(), 19)
        dbpwd = Mid(strm.ReadLine(), 19)
        dbuserid = Mid(strm.ReadLine(), 19)
        dbLoginType = Mid(strm.ReadLine(), 19)
        dbInd = Mid(strm.ReadLine(), 19)
        strm.Close()

        A_MasterName = strCompid & "Admindb"

        ' Only "S" uses a SQL login on the Admindb database. Any other value uses Windows
        ' authentication on the same database.
        If dbLoginType = "S" Then
            strcn = String.Format("Persist Security Info = False;Data Source =" + dbServer + ";Initial Catalog =" + A_MasterName + ";user id =" + dbuserid + ";password=" + dbpwd + ";")
        Else
            strcn = String.Format("Integrated Security=SSPI;Persist Security Info=False;Data Source =" + dbServer + ";Initial Catalog =" + A_MasterName)
        End If
        conmaster = New SqlConnection(strcn)
        conmaster.Open()

        ' Today is formatted as yyyy-MM-dd and tested against each row's startdate and enddate. If
        ' several ranges cover today, the first row returned is used.
        sql = "Select dbName from dbmaster where '" & Format(Today.Date, "yyyy-MM-dd") & "' between startdate and enddate"
        ComDT = ReturnDT(sql)
        If ComDT.Rows.Count > 0 Then
            A_tranName = ComDT.Rows(0)("dbname").ToString
            If dbLoginType = "S" Then
                strcn = String.Format("Persist Security Info = False;Data Source =" + dbServer + ";Initial Catalog =" + A_tranName + ";user id =" + dbuserid + ";password=" + dbpwd + ";")
            Else
                strcn = String.Format("Integrated Security=SSPI;Persist Security Info=False;Data Source =" + dbServer + ";Initial Catalog =" + A_tranName)
            End If
            contran = New SqlConnection(strcn)
            contran.Open()
        End If

        ' Each setting is read from Softcontrol on Admindb, and the given default is used when the
        ' setting has no row or its text is empty. NetDbName falls back to the user name value
        ' already resolved on the previous line.
        Dim serverName As String = GetSoftControl("NetServerName", "cloudsql.example")
        Dim userName As String = GetSoftControl("NetUserName", "clouduser")
        Dim password As String = GetSoftControl("Netpassword", "<password>")
        Dim NettableName As String = GetSoftControl("NetTableName", "TempNetOnlineAdminQry" & strCompid)
        Dim NetConnSys As String = GetSoftControl("NetConnectSys", "ConnectSystem" & strCompid)
        Dim NetDbName As String = GetSoftControl("NetDbName", userName)

        ' The remote connection always uses a SQL login, whatever dbLoginType says.
        strcn = String.Format("Persist Security Info = False;Data Source =" + serverName + ";Initial Catalog =" + NetDbName + ";user id =" + userName + ";password=" + password + ";")

        NetCon = New SqlConnection(strcn)
        NetCon.Open()

    End Sub
    ''' <summary>
    ''' Returns the first non-empty ctltext for ctlid from Softcontrol on conmaster, or def. Single
    ''' quotes in ctlid are doubled before it is placed in the query text.
    ''' </summary>
    Function GetSoftControl(ByVal ctlid As String, ByVal def As String) As String
        Dim Sql As String
        Sql = "select ctltext from Softcontrol where ctlid='" & Replace(ctlid, "'", "''") & "' and ctltext <> ''"
        ComDT = ReturnDT(Sql)
        If ComDT.Rows.Count = 0 Then
            Return def
        Else
            Return ComDT.Rows(0)("Ctltext").ToString
        End If
    End Function
    ''' <summary>
    ''' Runs strsql on conmaster, reopening it if it is closed. Tran is attached only when Tranact
    ''' is True. On any exception it shows the message and returns Nothing.
    ''' </summary>
    Public Function ReturnDT(ByVal strsql As String, Optional ByVal Tran As SqlTransaction = Nothing, Optional Tranact As Boolean = False) As DataTable
        Try
            If conmaster.State <> ConnectionState.Open Then
                conmaster.Open()
            End If
            Dim dtaGrid As New DataTable
            Dim cmd As SqlCommand
            If Tranact = True Then
                cmd = New SqlCommand(strsql, conmaster, Tran)
            Else
                cmd = New SqlCommand(strsql, conmaster)
            End If

            comDA = New SqlDataAdapter(cmd)
            comDA.Fill(dtaGrid)
            Return dtaGrid
        Catch ex As Exception
            MsgBox(ex.Message)
            ReturnDT = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs strsql on contran, the transaction database, with the same Tran/Tranact handling,
    ''' message display and Nothing result as ReturnDT.
    ''' </summary>
    Public Function ReturnDTTran(ByVal strsql As String, Optional ByVal Tran As SqlTransaction = Nothing, Optional Tranact As Boolean = False) As DataTable
        Try
            If conmaster.State <> ConnectionState.Open Then
                contran.Open()
            End If
            Dim dtaGrid As New DataTable
            Dim cmd As SqlCommand
            If Tranact = True Then
                cmd = New SqlCommand(strsql, contran, Tran)
            Else
                cmd = New SqlCommand(strsql, contran)
            End If

            comDA = New SqlDataAdapter(cmd)
            comDA.Fill(dtaGrid)
            Return dtaGrid
        Catch ex As Exception
            MsgBox(ex.Message)
            ReturnDTTran = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs strsql on NetCon, the remote database, and otherwise behaves like ReturnDT.
    ''' </summary>
    Public Function ReturnNetDT(ByVal strsql As String, Optional ByVal Tran As SqlTransaction = Nothing, Optional Tranact As Boolean = False) As DataTable
        Try
            If NetCon.State <> ConnectionState.Open Then
                NetCon.Open()
            End If
            Dim dtaGrid As New DataTable
            Dim cmd As SqlCommand
            If Tranact = True Then
                cmd = New SqlCommand(strsql, NetCon, Tran)
            Else
                cmd = New SqlCommand(strsql, NetCon)
            End If

            comDA = New SqlDataAdapter(cmd)
            comDA.Fill(dtaGrid)
            Return dtaGrid
        Catch ex As Exception
            MsgBox(ex.Message)
            ReturnNetDT = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs one generated CREATE TABLE per list entry on NetCon, reading the column metadata from
    ''' dbname. There is no Try, so a failing statement stops the loop and raises the exception to
    ''' the button handler.
    ''' </summary>
    Public Sub TableCreate(ByVal dbname As String)
        If NetCon.State <> ConnectionState.Open Then
            NetCon.Open()
        End If

        For i = 0 To lstNewTable.Items.Count - 1
            sql = TableString(lstNewTable.Items(i).ToString, dbname)
            Dim cms As New SqlCommand(sql, NetCon)
            cms.ExecuteNonQuery()
            txtQry.Text = lstNewTable.Items(i).ToString & " Inserted"
            txtQry.Refresh()
        Next
    End Sub
    ''' <summary>
    ''' Builds a CREATE TABLE statement from the syscolumns of dbname. PrimaryCol is the name of the
    ''' clustered primary-key index covering the column, and it is reused as the constraint name of
    ''' the key over all such columns.
    ''' TextCol is the text of the column's default.
    ''' </summary>
    Public Function TableString(ByVal TableName As String, ByVal dbname As String) As String
        Dim str, strDefault As String
        Dim strKey As String = ""
        Dim strKeyName As String = ""
        ' One row per column of TableName: its type name from master..systypes, length, precision,
        ' scale and colstat, plus PrimaryCol and TextCol. The system tables are qualified with
        ' dbname, but the query itself runs through conmaster.
        sql = " select t.name,c.name as colname,c.xusertype"
        sql = sql & " ,(select name from master..systypes as x where x.xusertype=c.xusertype) as type"
        sql = sql & " ,c.length,c.prec,c.scale,c.colstat"
        sql = sql & " ,(select top 1 i1.name From   " & dbname & "..sysindexkeys s1, " & dbname & "..Sysindexes i1 , 	" & dbname & "..Sysobjects o1, " & dbname & "..Syscolumns c1 Where i1.ID = s1.ID 	and     o1.parent_obj = i1.id and     i1.indid = s1.indid and     s1.id = c1.id 	and     s1.colid=c1.colid and     o1.xtype='PK' and     i1.indid = 1 and     o1.parent_obj = t.id and     c1.name = C.NAME ) as PrimaryCol"
        sql = sql & " ,(select top 1 text From    " & dbname & "..syscolumns c1," & dbname & "..syscomments m1 Where m1.ID = c1.cdefault and (select name from " & dbname & "..sysobjects where id = c1.id) = t.name and c1.cdefault in (select id from " & dbname & "..sysobjects where xtype='d') and c1.name = c.name) as TextCol"
        sql = sql & " ,colid"

        sql = sql & " from " & dbname & "..syscolumns as c "
        sql = sql & " inner join " & dbname & "..sysobjects as t on t.id=c.id where t.xtype='u' and t.Name = '" & Replace(TableName, "'", "''") & "'"
        Dim dtb As DataTable = ReturnDT(sql)
        For i = 0 To dtb.Rows.Count - 1
            Dim dr As DataRow = dtb.Rows(i)
            ' A column with a PrimaryCol value joins the key list and is written without a
            ' default. strKeyName keeps the last index name seen, and all key columns share it.
            If dr!Primarycol.ToString <> "" Then
                strKey = strKey & "," & dr!colname.ToString
                strKeyName = dr!Primarycol.ToString
                ' Types in this list are written without a size. numeric and decimal get
                ' (prec,scale), for example numeric(18,2), and every other type gets its stored
                ' length, for example a length of 50 gives "varchar (50)".
                If dr!type.ToString = "int" Or dr!type.ToString = "image" Or dr!type.ToString = "bit" Or dr!type.ToString = "smalldatetime" Or dr!type.ToString = "float" Or dr!type.ToString = "datetime" Or dr!type.ToString = "Image" Or dr!type.ToString = "Bit" Or dr!type.ToString = "Real" Or dr!type.ToString = "bigint" Or dr!type.ToString = "smallint" Or dr!type.ToString = "tinyint" Or dr!type.ToString = "uniqueidentifier" Or LCase(dr!type.ToString) = "text" Or LCase(dr!type.ToString) = "money" Or LCase(dr!type.ToString) = "smallmoney" Or LCase(dr!type.ToString) = "ntext" Or LCase(dr!type.ToString) = "date" Or LCase(dr!type.ToString) = "xml" Then
                    ' colstat 1 marks an identity column. The string is compared with 1 by VB's
                    ' implicit conversion.
                    If dr!colStat.ToString = 1 Then
                        str = str & "," & dr!colname.ToString & " " & dr!type.ToString & " identity "
                    Else
                        str = str & "," & dr!colname.ToString & "  " & dr!type.ToString & " "
                    End If
                ElseIf dr!type.ToString = "numeric" Or dr!type.ToString = "decimal" Then
                    str = str & "," & dr!colname.ToString & "   " & dr!type.ToString & "(" & dr!prec.ToString & "," & dr!scale.ToString & ") "
                Else
                    str = str & "," & dr!colname.ToString & "  " & dr!type.ToString & " (" & dr!length.ToString & ") "
                End If
            Else
                ' strDefault carries the default only for the current column and is cleared after
                ' it. Identity columns are written without it.
                If strDefault = "" Then
                    If dr!textcol.ToString <> "" Then
                        strDefault = " Default " & dr!textcol.ToString & "  "
                    End If
                End If

                If dr!type.ToString = "int" Or dr!type.ToString = "bit" Or dr!type.ToString = "image" Or dr!type.ToString = "smalldatetime" Or dr!type.ToString = "float" Or dr!type.ToString = "datetime" Or dr!type.ToString = "Image" Or dr!type.ToString = "Bit" Or dr!type.ToString = "Real" Or dr!type.ToString = "bigint" Or dr!type.ToString = "smallint" Or dr!type.ToString = "tinyint" Or dr!type.ToString = "uniqueidentifier" Or LCase(dr!type.ToString) = "text" Or LCase(dr!type.ToString) = "money" Or LCase(dr!type.ToString) = "smallmoney" Or LCase(dr!type.ToString) = "ntext" Or LCase(dr!type.ToString) = "date" Or LCase(dr!type.ToString) = "xml" Then
                    If dr!colStat.ToString = 1 Then
                        str = str & "," & dr!colname.ToString & " " & dr!type.ToString & " " & "identity "
                    Else
                        str = str & "," & dr!colname.ToString & "  " & dr!type.ToString & " " & strDefault
                    End If
                ElseIf dr!type.ToString = "numeric" Or dr!type.ToString = "decimal" Then
                    str = str & "," & dr!colname.ToString & "   " & dr!type.ToString & "(" & dr!prec.ToString & "," & dr!scale.ToString & ") " & strDefault
                Else
                    str = str & "," & dr!colname.ToString & "  " & dr!type.ToString & " (" & dr!length.ToString & ")" & strDefault
                End If
                strDefault = ""
            End If
            dr = Nothing
        Next
        ' The primary key is one constraint over all its columns, for example ",constraint PK_sales
        ' Primary key (Entrefno,ItemId)".
        If strKey <> "" Then
            ' Mid(strKey, 2) removes the leading comma. For example, strKey ",Entrefno,ItemId"
            ' becomes "Entrefno,ItemId".
            str = str & ",constraint " & strKeyName & " Primary key (" & Mid(strKey, 2) & ")"
        End If
        ' Mid drops the leading comma of the column list. For example, an int identity key Id
        ' named PK_Item plus a varchar(50) Name with default ('') gives " Create table Item( Id
        ' int identity ,Name  varchar (50) Default ('')  ,constraint PK_Item Primary key (Id) )".
        str = " Create table " & TableName & "( " & Mid(str, 2, Len(str)) & " )"
        str = Replace(str, "nvarchar(8000)", "nvarchar(3000)")
        ' Every "8000" anywhere in the statement becomes "3000", so "varchar (8000)" comes out as
        ' "varchar (3000)".
        str = Replace(str, "8000", "3000")
        TableString = str
    End Function
    ''' <summary>
    ''' Bulk-copies dt into TableName on NetCon. With no column mappings set, SqlBulkCopy matches
    ''' columns by position. NetCon is closed afterwards, so later callers reopen it through their
    ''' State checks. Errors are shown and swallowed.
    ''' </summary>
    Sub BulkInsertQry(ByVal TableName As String, ByVal dt As DataTable)
        Try
            Dim bulk As SqlBulkCopy = New SqlBulkCopy(NetCon)
            bulk.DestinationTableName = TableName
            If NetCon.State <> ConnectionState.Open Then
                NetCon.Open()
            End If
            bulk.WriteToServer(dt)
            NetCon.Close()
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Empties the cloud table, then re-sends every row as generated INSERT statements. An
    ''' exception stops the copy with its message, and rows from batches already executed stay in
    ''' the cloud table.
    ''' </summary>
    Public Sub DataAddRecord(ByVal dbname As String, ByVal Tablename As String)
        Try
            Dim cms As SqlCommand
            Dim Columns As String
            Dim tb As DataTable
            ' Gets the source columns in their stored order. The SELECT below lists them in that
            ' order, and the INSERTs carry no column list, so they fill the remote table by
            ' position.
            Columns = FetchCol(dbname & ".." & Tablename)

            Dim str, strins As String
            ' The table name is unqualified, so the truncate runs against NetCon's database. The
            ' read below is qualified with dbname and goes through conmaster.
            sql = "truncate table " & Tablename & ""
            If NetCon.State <> ConnectionState.Open Then
                NetCon.Open()
            End If
            cms = New SqlCommand(sql, NetCon)
            cms.ExecuteNonQuery()

            sql = "Select " & Columns & " from " & dbname & ".." & Tablename & ""
            tb = ReturnDT(sql)
            strins = ""
            Dim n As Integer = 1
            If tb.Rows.Count > 0 Then
                For i = 0 To tb.Rows.Count - 1
                    str = ""
                    ' Each value becomes a quoted literal with its single quotes doubled, or NULL
                    ' for DBNull. For example, O'Neil becomes 'O''Neil'. Non-string values are
                    ' converted to text by VB before Replace.
                    For col = 0 To tb.Columns.Count - 1
                        If str <> "" Then
                            If System.DBNull.Value.Equals(tb.Rows(i)(col)) Then
                                str = str & ",NULL"
                            Else
                                str = str & ",'" & Replace(tb.Rows(i)(col), "'", "''") & "'"
                            End If
                        Else
                            If System.DBNull.Value.Equals(tb.Rows(i)(col)) Then
                                str = "NULL"
                            Else
                                str = "'" & Replace(tb.Rows(i)(col), "'", "''") & "'"
                            End If
                        End If
                    Next
                    ' n starts at 1 and is incremented before each append, so it reaches 10 after
                    ' nine rows. Each batch therefore holds nine INSERTs: 20 rows are sent as 9, 9
                    ' and then 2 after the loop.
                    n = n + 1
                    ' Progress is zero-based, for example 0/24 through 24/24 for 25 rows.
                    lblCopyFiles.Text = Tablename & " " & i & "/" & tb.Rows.Count - 1
                    lblCopyFiles.Refresh()
                    strins = strins & vbCrLf & " Insert into " & Tablename & " values (" & str & ")"
                    If n = 10 Then
                        cms = New SqlCommand(strins, NetCon)
                        cms.ExecuteNonQuery()
                        n = 1
                        strins = ""
                    End If
                Next
                If strins <> "" Then
                    cms = New SqlCommand(strins, NetCon)
                    cms.ExecuteNonQuery()
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Appends the rows returned by the caller's sql to the remote Tablename without truncating it,
    ''' sending nine INSERTs per batch as DataAddRecord does. The INSERTs have no column list, so
    ''' the caller's query must return columns in the remote table's order.
    ''' </summary>
    Public Sub SingleDateAddRecord(ByVal sql As String, ByVal dbname As String, ByVal Tablename As String)
        Try
            Dim cms As SqlCommand
            Dim Columns As String
            Dim tb As DataTable

            Columns = FetchCol(dbname & ".." & Tablename)

            Dim str, strins As String
            tb = ReturnDT(sql)
            strins = ""
            Dim n As Integer = 1
            If tb.Rows.Count > 0 Then
                For i = 0 To tb.Rows.Count - 1
                    str = ""
                    For col = 0 To tb.Columns.Count - 1
                        If str <> "" Then
                            If System.DBNull.Value.Equals(tb.Rows(i)(col)) Then
                                str = str & ",NULL"
                            Else
                                str = str & ",'" & Replace(tb.Rows(i)(col), "'", "''") & "'"
                            End If
                        Else
                            If System.DBNull.Value.Equals(tb.Rows(i)(col)) Then
                                str = "NULL"
                            Else
                                str = "'" & Replace(tb.Rows(i)(col), "'", "''") & "'"
                            End If
                        End If
                    Next
                    n = n + 1
                    lblCopyFiles.Text = Tablename & " " & i & "/" & tb.Rows.Count - 1
                    lblCopyFiles.Refresh()
                    strins = strins & vbCrLf & " Insert into " & Tablename & " values (" & str & ")"
                    If n = 10 Then
                        cms = New SqlCommand(strins, NetCon)
                        cms.ExecuteNonQuery()
                        n = 1
                        strins = ""
                    End If

                Next
                If strins <> "" Then
                    cms = New SqlCommand(strins, NetCon)
                    cms.ExecuteNonQuery()
                End If
            End If

        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' The "1 &lt;&gt; 1" filter returns no rows but still gives the column schema. The names are
    ''' joined with commas, for example "Entrefno,ItemId,Qty".
    ''' </summary>
    Public Function FetchCol(ByVal tblname As String) As String
        Dim st As String = ""
        Dim dtb As DataTable = ReturnDT("select * From " & tblname & " where 1 <> 1 ")
        For i = 0 To dtb.Columns.Count - 1
            If st = "" Then
                st = dtb.Columns(i).ColumnName
            Else
                st = st & "," & dtb.Columns(i).ColumnName
            End If
        Next

        FetchCol = st
    End Function
    ''' <summary>
    ''' For each local non-temp user table of dbname, empties the remote table of the same name and
    ''' refills it. Tables with more than 1000 rows (1001 and up) go through DataAddRecord, which
    ''' truncates and re-reads the table itself, and smaller ones go through a single bulk copy.
    ''' There is no Try, so a failing truncate stops the loop.
    ''' </summary>
    Sub DataAdd(ByVal dbname As String)
        Dim dt As DataTable
        sql = "Select Name from " & dbname & "..sysobjects where Xtype = 'u' and Name not like 'temp%'"
        Dim TableName As String
        Dim tbl As DataTable = ReturnDT(sql)
        For i = 0 To tbl.Rows.Count - 1
            TableName = tbl.Rows(i)("Name").ToString
            sql = "truncate table " & TableName & ""
            If NetCon.State <> ConnectionState.Open Then
                NetCon.Open()
            End If
            Dim cms As New SqlCommand(sql, NetCon)
            cms.ExecuteNonQuery()
            sql = "Select * from " & dbname & ".." & TableName & ""
            dt = ReturnDT(sql)
            If dt.Rows.Count > 1000 Then
                DataAddRecord(dbname, TableName)
            Else
                BulkInsertQry(TableName, dt)
                txtQry.Text = "Data Add to " & TableName
                txtQry.Refresh()
            End If

        Next
    End Sub

    ''' <summary>
    ''' Opens every connection before any button can be used.
    ''' </summary>
    Private Sub frmCloudMapping_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dbConnection()
    End Sub

    ''' <summary>
    ''' Works like the master button but lists the transaction database's tables, read through
    ''' conmaster with an A_tranName prefix. There is no second pass for tempnet tables here.
    ''' </summary>
    Private Sub btnTransdbInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransdbInsert.Click
        lstNewTable.Items.Clear()
        sql = "Select Name from " & A_tranName & "..sysobjects where Xtype = 'u' and Name not like 'temp%'"
        Dim dt As DataTable = ReturnDT(sql)
        For i = 0 To dt.Rows.Count - 1
            If CloudTablecheck(dt.Rows(i)("name").ToString) = False Then
                lstNewTable.Items.Add(dt.Rows(i)("name").ToString)
            End If
        Next

        If MsgBox("Transaction db Create?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            TableCreate(A_tranName)
        End If
        If MsgBox("data insert?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            DataAdd(A_tranName)
        End If

        MsgBox("completed", MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' Drops every user table in the remote database, one DROP at a time, showing each statement in
    ''' txtQry. Any error stops the loop and shows its message.
    ''' </summary>
    Private Sub btnDropTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDropTable.Click
        Try
            Dim cms As SqlCommand
            If NetCon.State <> ConnectionState.Open Then
                NetCon.Open()
            End If
            sql = "Select Name from sysobjects where Xtype = 'u'"
            Dim tb As DataTable = ReturnNetDT(sql)

            For i = 0 To tb.Rows.Count - 1

                sql = " Drop table " & tb.Rows(i)("Name").ToString & ""
                cms = New SqlCommand(sql, NetCon)
                cms.ExecuteNonQuery()
                txtQry.Text = sql
                txtQry.Refresh()
            Next
            MsgBox("completed", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Lists Admindb procedures, skipping names containing "compare", for which CloudTablecheck
    ''' finds no remote user table of the same name. It then recreates them remotely without asking
    ''' first.
    ''' </summary>
    Private Sub BtnSP_Insert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSP_Insert.Click
        lstNewTable.Items.Clear()
        sql = "Select Name from sysobjects where Xtype = 'P' and Name not like '%compare%'"
        Dim dt As DataTable = ReturnDT(sql)
        For i = 0 To dt.Rows.Count - 1
            If CloudTablecheck(dt.Rows(i)("name").ToString) = False Then
                lstNewTable.Items.Add(dt.Rows(i)("name").ToString)
            End If
        Next
        spCreate(A_MasterName)
    End Sub
    ''' <summary>
    ''' For each listed name, drops any remote object of that name as a procedure and then runs the
    ''' definition text that spString returns. The drop has to come first, because running the
    ''' CREATE PROCEDURE text fails while a procedure of that name exists.
    ''' </summary>
    Public Sub spCreate(ByVal dbname As String)
        If NetCon.State <> ConnectionState.Open Then
            NetCon.Open()
        End If

        For i = 0 To lstNewTable.Items.Count - 1
            sql = "Select 1 from Sysobjects where name = '" & Replace(lstNewTable.Items(i).ToString, "'", "''") & "'"
            ComDT = ReturnNetDT(sql)
            If ComDT.Rows.Count > 0 Then
                sql = "Drop Procedure " & lstNewTable.Items(i).ToString & ""
                Dim cms As New SqlCommand(sql, NetCon)
                cms.ExecuteNonQuery()
            End If
            sql = spString(lstNewTable.Items(i).ToString, dbname)
            Dim cms1 As New SqlCommand(sql, NetCon)
            cms1.ExecuteNonQuery()
            txtQry.Text = lstNewTable.Items(i).ToString & " Inserted"
            txtQry.Refresh()
        Next
    End Sub
    ''' <summary>
    ''' sp_helptext returns the definition as rows of text in order. They are concatenated with
    ''' nothing added between them. The text is read through conmaster, so it comes from Admindb
    ''' whatever dbname is.
    ''' </summary>
    Public Function spString(ByVal spName As String, ByVal dbname As String) As String
        Dim str As String = ""
        sql = "sp_helptext " & spName & ""
        ComDT = ReturnDT(sql)
        If ComDT.Rows.Count > 0 Then
            For i = 0 To ComDT.Rows.Count - 1
                str = str & "" & ComDT.Rows(i)(0).ToString
            Next
        End If
        spString = str
    End Function

    ''' <summary>
    ''' Lists the transaction database's procedures the same way and recreates them remotely with
    ''' definitions read through contran.
    ''' </summary>
    Private Sub BtnspTransaction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnspTransaction.Click
        lstNewTable.Items.Clear()
        sql = "Select Name from " & A_tranName & "..sysobjects where Xtype = 'P' and Name not like '%compare%'"
        Dim dt As DataTable = ReturnDT(sql)
        For i = 0 To dt.Rows.Count - 1
            If CloudTablecheck(dt.Rows(i)("name").ToString) = False Then
                lstNewTable.Items.Add(dt.Rows(i)("name").ToString)
            End If
        Next
        spCreateTran(A_tranName)
    End Sub
    Public Sub spCreateTran(ByVal dbname As String)
        If NetCon.State <> ConnectionState.Open Then
            NetCon.Open()
        End If

        For i = 0 To lstNewTable.Items.Count - 1
            sql = "Select 1 from Sysobjects where name = '" & Replace(lstNewTable.Items(i).ToString, "'", "''") & "'"
            ComDT = ReturnNetDT(sql)
            If ComDT.Rows.Count > 0 Then
                sql = "Drop Procedure " & lstNewTable.Items(i).ToString & ""
                Dim cms As New SqlCommand(sql, NetCon)
                cms.ExecuteNonQuery()
            End If
            sql = spStringTran(lstNewTable.Items(i).ToString, dbname)
            Dim cms1 As New SqlCommand(sql, NetCon)
            cms1.ExecuteNonQuery()
            txtQry.Text = lstNewTable.Items(i).ToString & " Inserted"
            txtQry.Refresh()
        Next
    End Sub
    ''' <summary>
    ''' Same as spString, but sp_helptext runs on contran, so the definition comes from the
    ''' transaction database.
    ''' </summary>
    Public Function spStringTran(ByVal spName As String, ByVal dbname As String) As String
        Dim str As String = ""
        sql = "sp_helptext " & spName & ""
        ComDT = ReturnDTTran(sql)
        If ComDT.Rows.Count > 0 Then
            For i = 0 To ComDT.Rows.Count - 1
                str = str & "" & ComDT.Rows(i)(0).ToString
            Next
        End If
        spStringTran = str
    End Function

    ''' <summary>
    ''' Refills every remote table from the transaction database through DataAdd, after a Yes,
    ''' without creating any tables.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        lstNewTable.Items.Clear()
        sql = "Select Name from " & A_tranName & "..sysobjects where Xtype = 'u' and Name not like 'temp%'"
        Dim dt As DataTable = ReturnDT(sql)
        If MsgBox("data insert?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            DataAdd(A_tranName)
        End If

        MsgBox("completed", MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' Fills the list with every non-temp user table, sorted by name, from the master database on
    ''' Yes or the transaction database on No. It does not check the remote side; the list then
    ''' feeds the per-table copy button and the list's key handler.
    ''' </summary>
    Private Sub BtnTableOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTableOnly.Click
        lstNewTable.Items.Clear()
        If MsgBox("MASTER?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            sql = "Select Name from sysobjects where Xtype = 'u' and Name not like 'temp%' order by name"
        Else
            sql = "Select Name from " & A_tranName & "..sysobjects where Xtype = 'u' and Name not like 'temp%' order by name"
        End If

        Dim dt As DataTable = ReturnDT(sql)
        For i = 0 To dt.Rows.Count - 1
            lstNewTable.Items.Add(dt.Rows(i)("name").ToString)
        Next
    End Sub

    ''' <summary>
    ''' End terminates the process at once.
    ''' </summary>
    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        End
    End Sub
    ''' <summary>
    ''' Copies one local table to the remote table of the same name. With more than 1000 rows, it
    ''' bulk-copies in chunks of 500 taken from clones of the schema, so 1200 rows go as 500, 500
    ''' and 200, and this branch does not truncate first. With 1 to 1000 rows, it truncates the
    ''' remote table and bulk-copies once. With none, it only reports "No Data".
    ''' </summary>
    Public Sub TableDatacopy(ByVal TableName As String, ByVal dbname As String)
        Dim dt As DataTable
        sql = "Select * from " & dbname & ".." & TableName & ""
        dt = ReturnDT(sql)
        If dt.Rows.Count > 1000 Then
            Dim tab1 As DataTable = dt.Clone
            Dim rcount As Integer = 0
            For i = 0 To dt.Rows.Count - 1
                tab1.ImportRow(dt.Rows(i))
                rcount = rcount + 1
                If rcount = 500 Then
                    BulkInsertQry(TableName, tab1)
                    rcount = 0
                    tab1 = dt.Clone
                End If
            Next
            If rcount <> 0 Then
                BulkInsertQry(TableName, tab1)
            End If
        Else
            If dt.Rows.Count > 0 Then
                sql = "truncate table " & TableName & ""
                If NetCon.State <> ConnectionState.Open Then
                    NetCon.Open()
                End If
                Dim cms As New SqlCommand(sql, NetCon)
                cms.ExecuteNonQuery()
                BulkInsertQry(TableName, dt)
                MsgBox("Copyed", MsgBoxStyle.OkOnly)
            Else
                MsgBox("No Data", MsgBoxStyle.OkOnly)
                txtQry.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Space re-sends the selected table from the master database, and F1 re-sends it from the
    ''' transaction database. Both go through DataAddRecord, which truncates the remote table first.
    ''' </summary>
    Private Sub lstNewTable_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstNewTable.KeyDown
        If e.KeyCode = Keys.Space Then
            DataAddRecord(A_MasterName, lstNewTable.SelectedItem)
        ElseIf e.KeyCode = Keys.F1 Then
            DataAddRecord(A_tranName, lstNewTable.SelectedItem)
        End If
    End Sub

    Private Sub lstNewTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstNewTable.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Copies the table selected in the list, from the master database on Yes and from the
    ''' transaction database on No, as Table Only lists them.
    ''' </summary>
    Private Sub BtnCopyTableWise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCopyTableWise.Click
        If MsgBox("MASTER?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            TableDatacopy(lstNewTable.SelectedItem, A_MasterName)
        Else
            TableDatacopy(lstNewTable.SelectedItem, A_tranName)
        End If

    End Sub

    ''' <summary>
    ''' Re-sends one day's rows, taking the date from dtpDate as yyyy-MM-dd. For each table, the
    ''' remote rows for that date are deleted, then the local transaction database rows for the same
    ''' date are appended.
    ''' </summary>
    Private Sub BtnTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTransfer.Click

        Dim cms As SqlCommand
        If NetCon.State <> ConnectionState.Open Then
            NetCon.Open()
        End If
        'customer
        sql = "delete from customer where Entrefno in (select Entrefno from Saleshead where billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "')"
        cms = New SqlCommand(sql, NetCon)
        cms.ExecuteNonQuery()
        sql = "Select * from  " & A_tranName & "..customer where Entrefno in (select Entrefno from " & A_tranName & "..Saleshead where billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "')"
        SingleDateTransfer(sql, A_tranName, "Customer")

        'sales
        sql = "delete from Sales where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        cms = New SqlCommand(sql, NetCon)
        cms.ExecuteNonQuery()
        sql = "Select * from  " & A_tranName & "..Sales where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        SingleDateTransfer(sql, A_tranName, "sales")

        'Exchange
        sql = "delete from Exchange where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        cms = New SqlCommand(sql, NetCon)
        cms.ExecuteNonQuery()
        sql = "Select * from  " & A_tranName & "..Exchange where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        SingleDateTransfer(sql, A_tranName, "Exchange")

        'itemtag
        sql = "delete from itemtag where Trandate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        cms = New SqlCommand(sql, NetCon)
        cms.ExecuteNonQuery()
        sql = "Select * from  " & A_tranName & "..itemtag where Trandate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        SingleDateTransfer(sql, A_tranName, "itemtag")
        'Saleshead
        sql = "delete from Saleshead where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        cms = New SqlCommand(sql, NetCon)
        cms.ExecuteNonQuery()
        sql = "Select * from  " & A_tranName & "..Saleshead where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        SingleDateTransfer(sql, A_tranName, "Saleshead")
        'outstanding
        sql = "delete from outstanding where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        cms = New SqlCommand(sql, NetCon)
        cms.ExecuteNonQuery()
        sql = "Select * from  " & A_tranName & "..outstanding where Billdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        SingleDateTransfer(sql, A_tranName, "outstanding")

        'itempurch
        sql = "delete from itempurch where dcdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        cms = New SqlCommand(sql, NetCon)
        cms.ExecuteNonQuery()
        sql = "Select * from  " & A_tranName & "..itempurch where dcdate = '" & Format(dtpDate.Value, "yyyy-MM-dd") & "'"
        SingleDateTransfer(sql, A_tranName, "itempurch")
        ' Closed at the end; the next user reopens it through its State check.
        NetCon.Close()
        MsgBox("Updated", MsgBoxStyle.OkOnly)
    End Sub
    ''' <summary>
    ''' SingleDateAddRecord runs the same sql again and appends its rows to the remote tableName.
    ''' </summary>
    Public Sub SingleDateTransfer(ByVal sql As String, ByVal dbname As String, ByVal tableName As String)
        Dim dt As DataTable = ReturnDT(sql)
        SingleDateAddRecord(sql, dbname, tableName)
    End Sub
End Class
