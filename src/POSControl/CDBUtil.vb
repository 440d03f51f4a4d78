Imports MySql.Data.MySqlClient
Imports System.Text
Imports System.Configuration

Namespace POSControl
Public Class CDBUtil
    ''' <summary>
    ''' Connection string that EstablishConnection falls back to whenever it is given an empty
    ''' server name; it is set once in the constructor and has no port, pooling or timeout options,
    ''' so the driver defaults apply.
    ''' </summary>
    Public ConnectionStringRemote As String
    ''' <summary>
    ''' Backing field for ConnectionString; the parameterless EstablishConnection uses it.
    ''' </summary>
    Private m_cnnstr As String
    Private m_UserName As String
    Private m_Password As String


    Public Sub New()
        ' The server and database come from the DBServer2 and DBName app settings. A missing key
        ' adds nothing, so the connection string ends in an empty SERVER or DATABASE value.
        ' Connect Timeout is in seconds.
        ConnectionString = "Port=3307;Pooling=True;Use Compression=True;Allow Batch=True;Connect Timeout=100000;UID=POSAdmin;PASSWORD=<password>;SERVER=" + ConfigurationSettings.AppSettings("DBServer2") + ";DATABASE=" + ConfigurationSettings.AppSettings("DBName")
        ConnectionStringRemote = "UID=POSAdmin;PASSWORD=<password>;SERVER=192.168.0.1;DATABASE=POS"
    End Sub

    Public Property ConnectionString() As String
        Get
            Return Me.m_cnnstr
        End Get
        Set(ByVal Value As String)
            m_cnnstr = Value
        End Set
    End Property

    Public Property UUserName() As String
        Get
            Return Me.m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    Public Property UPassword() As String
        Get
            Return Me.m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an already opened connection that the caller owns and must close, normally through
    ''' CloseConnection. If Open fails, the exception goes to the caller.
    ''' </summary>
    Public Function EstablishConnection() As MySqlConnection
        Dim cnn As New MySqlConnection(ConnectionString)
        cnn.Open()
        Return cnn

    End Function

    Public Function EstablishConnection(ByVal CnnString As String) As MySqlConnection
        Dim cnn As MySqlConnection

        ' An empty server name ignores the settings below and connects with
        ' ConnectionStringRemote.
        If CnnString = "" Then
            cnn = New MySqlConnection(Me.ConnectionStringRemote)
        Else
            ' The database name is fixed here. The overload below lets the caller choose it.
            Dim strConnection As String = "Port=3307;Pooling=True;Use Compression=True;Allow Batch=True;Connect Timeout=100000;UID=POSAdmin;PASSWORD=<password>;SERVER=" + CnnString + ";DATABASE=promise"
            cnn = New MySqlConnection(strConnection)
        End If
        cnn.Open()
        Return cnn

    End Function

    Public Function EstablishConnection(ByVal CnnString As String, ByVal DBName As String) As MySqlConnection
        Dim cnn As MySqlConnection

        If CnnString = "" Then
            cnn = New MySqlConnection(Me.ConnectionStringRemote)
        Else
            Dim strConnection As String = "Port=3307;Pooling=True;Use Compression=True;Allow Batch=True;Connect Timeout=100000;UID=POSAdmin;PASSWORD=<password>;SERVER=" + CnnString + ";DATABASE=" + DBName
            cnn = New MySqlConnection(strConnection)
        End If
        cnn.Open()
        Return cnn

    End Function

    Public Function EstablishConnection(ByVal CnnString As String, ByVal DBName As String, ByVal UID As String, ByVal Password As String) As MySqlConnection
        Dim cnn As MySqlConnection

        If CnnString = "" Then
            cnn = New MySqlConnection(Me.ConnectionStringRemote)
        Else
            ' This string names no port, pooling or timeout, so the driver defaults apply, unlike
            ' the other overloads.
            Dim strConnection As String = "SERVER=" + CnnString + ";DATABASE=" + DBName + ";UID=" + UID + ";PASSWORD=" + Password + ";"
            cnn = New MySqlConnection(strConnection)
        End If
        cnn.Open()
        Return cnn

    End Function

    Public Sub CloseConnection(ByVal cnn As MySqlConnection)
        ' When pooling is on, Close hands the physical connection back to the pool. Because the
        ' parameter is ByVal, the caller's variable still refers to the closed object.
        cnn.Close()
        cnn = Nothing

    End Sub

    Public Function sqlExecute(ByVal query As String, ByVal cnn As MySqlConnection) As Integer
        Dim effected As Integer
        Dim cmd As New MySqlCommand(query, cnn)
        ' A CommandTimeout of 0 lets the statement run with no time limit.
        cmd.CommandTimeout = 0
        effected = cmd.ExecuteNonQuery()
        ' ExecuteNonQuery can return -1 for statements that report no row count. That value comes
        ' back as 0, so the result is never negative.
        If effected > 0 Then
            Return effected
        Else
            Return 0
        End If
    End Function

    Public Function sqlExecute(ByVal SqlStatement As String, objConnection As MySqlConnection, objTransaction As MySqlTransaction) As Integer
        ' The command must be given the same transaction that is active on the connection. The
        ' connector rejects commands on a connection that has an open transaction unless they are
        ' enlisted in it.
        Dim objCmd As New MySqlCommand(SqlStatement, objConnection, objTransaction)
        objCmd.CommandTimeout = 0
        Dim effected As Integer
        effected = objCmd.ExecuteNonQuery
        If effected > 0 Then
            Return effected
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The reader is returned open. The caller must close it before running any other command on
    ''' the same connection, because a MySQL connection allows only one open reader at a time.
    ''' </summary>
    Public Function sqlRetrive(ByVal query As String, ByVal cnn As MySqlConnection) As MySqlDataReader
        Dim ds As MySqlDataReader
        Dim cmd = New MySqlCommand(query, cnn)
        ds = cmd.ExecuteReader()
        Return ds

    End Function

    Public Function List(ByVal query As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim dt As New DataTable
        Dim da As MySqlDataAdapter
        ' Fill opens a closed connection and closes it again, but leaves an already open one open.
        da = New MySqlDataAdapter(query, objCnn)
        da.SelectCommand.CommandTimeout = 0
        da.Fill(dt)
        Return dt
    End Function

    Public Function List(ByVal query As String, ByVal objCnn As MySqlConnection, ByVal objTransaction As MySqlTransaction) As DataTable
        Dim dt As New DataTable
        Dim da As MySqlDataAdapter
        Dim objLcmd As New MySqlCommand(query, objCnn, objTransaction)
        objLcmd.CommandTimeout = 0
        da = New MySqlDataAdapter(objLcmd)
        da.Fill(dt)
        Return dt
    End Function

    Public Function AddUpdateTable(ByVal Request As Object, ByVal ExtraSQL() As String, ByVal TableName As String, ByVal TableKey As String, ByVal objCnn As MySqlConnection) As String
        Dim Mode As String
        Dim objDB As New DBInfo
        Dim Statements(1) As String
        Dim SqlStmt As String

        ' A key value of 0 in the posted form means a new row, and any other value means update.
        ' The check compares the form value numerically, so a missing or non-numeric key makes the
        ' comparison fail before the Try.
        If Request.Form(TableKey) = 0 Then Mode = "Add" Else Mode = "Update"
        ' Errors raised while building the statement are not caught here and reach the caller.
        SqlStmt = objDB.AddUpdateQuery(TableName, TableKey, Request, ExtraSQL, Mode, objCnn)

        Dim objLTrans As MySqlTransaction
        Try
            objLTrans = objCnn.BeginTransaction(IsolationLevel.Serializable)
            sqlExecute(SqlStmt, objCnn, objLTrans)
            objLTrans.Commit()
        Catch exp As Exception
            ' objLTrans is still Nothing if BeginTransaction itself failed, which is why it is
            ' checked before Rollback. On failure the SQL text is returned instead of "Success",
            ' so callers compare the result with "Success".
            If Not objLTrans Is Nothing Then objLTrans.Rollback()
            Return SqlStmt
        End Try
        Return "Success"
    End Function

    Public Function AddUpdatePrinter(ByVal Request As Object, ByVal ExtraSQL() As String, ByVal TableName As String, ByVal TableKey As String, ByVal objCnn As MySqlConnection) As String
        Dim Mode As String
        Dim objDB As New DBInfo
        Dim Statements(1) As String
        Dim SqlStmt As String

        ' Unlike AddUpdateTable, the marker for a new record here is -1, so 0 counts as an
        ' existing key and leads to an update.
        If Request.Form(TableKey) = -1 Then Mode = "Add" Else Mode = "Update"
        SqlStmt = objDB.AddUpdateQuery(TableName, TableKey, Request, ExtraSQL, Mode, objCnn)

        Dim objLTrans As MySqlTransaction
        Try
            objLTrans = objCnn.BeginTransaction(IsolationLevel.Serializable)
            sqlExecute(SqlStmt, objCnn, objLTrans)
            objLTrans.Commit()
        Catch exp As Exception
            If Not objLTrans Is Nothing Then objLTrans.Rollback()
            Return SqlStmt
        End Try
        Return "Success"
    End Function

    Public Function DeleteItem(ByVal TableName As String, ByVal TableKey As String, ByVal IDValue As Integer, objCnn As MySqlConnection) As String
        ' This is a soft delete that sets the Deleted flag instead of removing the row. For
        ' example, table T, key K and IDValue 5 give "UPDATE T SET Deleted=1 WHERE K=5". It runs
        ' outside any transaction.
        Dim SQLStmt As String = "UPDATE " + TableName + " SET Deleted=1 WHERE " + TableKey + "=" + IDValue.ToString
        Try
            sqlExecute(SQLStmt, objCnn)
            Return "Success"
        Catch exp As Exception
            Return SQLStmt
        End Try

    End Function

    Public Function BackupDB(ByVal DBName As String, ByVal DBDevice As String, objCnn As MySqlConnection) As String
        Dim SqlStmt As String
        Try
            Dim Result As Integer
            ' Shell waits up to 1000 ms for the archiver to finish and returns its process ID if
            ' it is still running after that time. Only an exception changes the returned result.
            Result = Shell("""C:\Program Files\WinZip\WINZIP32.EXE"" -min -a D:\Inetpub\wwwroot\MySQLPOS\DBBackup\test.zip D:\Inetpub\wwwroot\MySQLPOS\DBBackup\*.*", AppWinStyle.MinimizedFocus, True, 1000)
        Catch exp As Exception
            Return SqlStmt
        End Try
        Return "Success"
    End Function

    Public Function GetDBList(ByVal QueryString As String, ByVal TableKey As String, ByVal objCnn As MySqlConnection) As String
        Dim i As Integer
        Dim FinalString As New StringBuilder()
        Dim dtDyn As New DataTable
        Dim ValueString As String


        dtDyn = List(QueryString, objCnn)

        For i = 0 To dtDyn.Rows.Count - 1
            ' Each row adds a comma and then the key value, so rows with keys 3 and 7 build
            ' ",3,7".
            FinalString = FinalString.Append("," + dtDyn.Rows(i)(TableKey).ToString)
        Next
        ValueString = FinalString.ToString
        ' When there are no rows, or only one row with an empty key, the result is "0", so callers
        ' always get a non-empty list. Otherwise Right drops the leading comma, so ",3,7" becomes
        ' "3,7".
        If Trim(ValueString) = "," Or Trim(ValueString) = "" Then
            ValueString = "0"
        Else
            ValueString = Right(ValueString, Len(ValueString) - 1)
        End If
        Return ValueString
    End Function

End Class
End Namespace
