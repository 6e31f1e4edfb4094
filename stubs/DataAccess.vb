' Stand-in for the maker's data-access library (Tssipl.Practices.EnterpriseLibrary.Data), which can't be had here.
' It runs the services' stored procedures and given T-SQL on the MariaDB stand-in through MySqlConnector.
Imports System.Configuration
Imports System.Text.RegularExpressions

Namespace Tssipl.Practices.EnterpriseLibrary.Data

    ''' <summary>A connectionStrings name of the application's config file.</summary>
    Public Class AdConnectionInfo
        Public Property Name As String

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Friend Function ConnectionString() As String
            Return ConfigurationManager.ConnectionStrings(Name).ConnectionString
        End Function
    End Class

    Public Class Database
        Private ReadOnly _info As AdConnectionInfo

        Public Sub New(name As String)
            _info = New AdConnectionInfo(name)
        End Sub

        ''' <summary>An unopened connection for the configured name.</summary>
        Public Function CreateConnection() As DbConnection
            Return New MySqlConnection(_info.ConnectionString())
        End Function
    End Class

    Public Class AdDataAccessOptions
        Public Property StoredProcedureName As String
        Public Property StoredProcedureParamList As Dictionary(Of String, Object)
        Public Property ConnectionInfo As AdConnectionInfo
        Public Property Query As String
        Public Property Transaction As DbTransaction
        Public Property CommandTimeout As Integer
        Public Property Entity As Object
        Public Property NewPkValue As Long
    End Class

    Public Class AdDataAccessComponent

        ''' <summary>Runs the stored procedure; returns every result set and writes the OUT values back as "@"+name.</summary>
        Public Shared Function Execute(options As AdDataAccessOptions) As DataSet
            Return Run(options.Transaction, options.ConnectionInfo, options.CommandTimeout,
                Function(cmd)
                    Dim paramList = If(options.StoredProcedureParamList, New Dictionary(Of String, Object))
                    cmd.CommandText = "SELECT PARAMETER_NAME, PARAMETER_MODE FROM information_schema.PARAMETERS " &
                        "WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE' ORDER BY ORDINAL_POSITION"
                    cmd.Parameters.AddWithValue("@name", options.StoredProcedureName)
                    Dim procParams As New List(Of KeyValuePair(Of String, String))
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            procParams.Add(New KeyValuePair(Of String, String)(reader.GetString(0), reader.GetString(1)))
                        End While
                    End Using
                    cmd.Parameters.Clear()
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = options.StoredProcedureName
                    For Each p In procParams
                        Dim parameter = cmd.Parameters.AddWithValue("@" & p.Key, ToDbValue(FindValue(paramList, p.Key)))
                        If p.Value = "OUT" Then parameter.Direction = ParameterDirection.Output
                        If p.Value = "INOUT" Then parameter.Direction = ParameterDirection.InputOutput
                    Next
                    Dim ds = Fill(cmd)
                    For Each parameter As MySqlParameter In cmd.Parameters
                        If parameter.Direction <> ParameterDirection.Input Then
                            Dim key = FindKey(paramList, parameter.ParameterName.Substring(1))
                            paramList(If(key, parameter.ParameterName)) = parameter.Value
                        End If
                    Next
                    Return ds
                End Function)
        End Function

        Public Shared Function [Select](options As AdDataAccessOptions) As DataSet
            Return Run(options.Transaction, options.ConnectionInfo, options.CommandTimeout, Function(cmd) Fill(cmd, options.Query))
        End Function

        Public Shared Function [Select](query As String, connectionInfo As AdConnectionInfo) As DataSet
            Return Run(Nothing, connectionInfo, 0, Function(cmd) Fill(cmd, query))
        End Function

        Public Shared Function [Select](query As String, connectionName As String) As DataSet
            Return [Select](query, New AdConnectionInfo(connectionName))
        End Function

        Public Shared Function [Select](transaction As DbTransaction, query As String, connectionName As String) As DataSet
            Return Run(transaction, New AdConnectionInfo(connectionName), 0, Function(cmd) Fill(cmd, query))
        End Function

        ''' <summary>Inserts the entity's non-Nothing properties into the table named after its class; sets NewPkValue.</summary>
        Public Shared Function Insert(options As AdDataAccessOptions) As Integer
            Return Run(options.Transaction, options.ConnectionInfo, options.CommandTimeout,
                Function(cmd)
                    Dim values = EntityValues(options.Entity)
                    cmd.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", options.Entity.GetType().Name,
                        String.Join(", ", values.Keys), String.Join(", ", values.Keys.Select(Function(k) "@" & k)))
                    AddValues(cmd, values)
                    Dim count = cmd.ExecuteNonQuery()
                    options.NewPkValue = cmd.LastInsertedId
                    Return count
                End Function)
        End Function

        ''' <summary>Updates the entity's non-Nothing properties in the row of its primary key; returns the rows affected.</summary>
        Public Shared Function Update(options As AdDataAccessOptions) As Integer
            Return Run(options.Transaction, options.ConnectionInfo, options.CommandTimeout,
                Function(cmd)
                    Dim table = options.Entity.GetType().Name
                    Dim key = PrimaryKey(cmd, table)
                    Dim values = EntityValues(options.Entity)
                    cmd.CommandText = String.Format("UPDATE {0} SET {1} WHERE {2} = @{2}", table,
                        String.Join(", ", values.Keys.Where(Function(k) Not k.Equals(key, StringComparison.OrdinalIgnoreCase)).Select(Function(k) k & " = @" & k)), key)
                    AddValues(cmd, values)
                    Return cmd.ExecuteNonQuery()
                End Function)
        End Function

        ''' <summary>Deletes the row of the entity's primary key; returns the rows affected.</summary>
        Public Shared Function Delete(options As AdDataAccessOptions) As Integer
            Return Run(options.Transaction, options.ConnectionInfo, options.CommandTimeout,
                Function(cmd)
                    Dim table = options.Entity.GetType().Name
                    Dim key = PrimaryKey(cmd, table)
                    cmd.CommandText = String.Format("DELETE FROM {0} WHERE {1} = @{1}", table, key)
                    cmd.Parameters.AddWithValue("@" & key, ToDbValue(EntityValues(options.Entity).FirstOrDefault(Function(v) v.Key.Equals(key, StringComparison.OrdinalIgnoreCase)).Value))
                    Return cmd.ExecuteNonQuery()
                End Function)
        End Function

        ' Runs work on the transaction's connection, or on a new connection that is closed afterwards.
        Private Shared Function Run(Of T)(transaction As DbTransaction, connectionInfo As AdConnectionInfo, timeout As Integer, work As Func(Of MySqlCommand, T)) As T
            Dim connection As MySqlConnection = Nothing
            If transaction Is Nothing Then
                connection = New MySqlConnection(connectionInfo.ConnectionString())
                connection.Open()
            End If
            Try
                Using cmd As New MySqlCommand()
                    cmd.Connection = If(connection, DirectCast(transaction.Connection, MySqlConnection))
                    cmd.Transaction = DirectCast(transaction, MySqlTransaction)
                    If timeout > 0 Then cmd.CommandTimeout = timeout
                    Return work(cmd)
                End Using
            Finally
                If connection IsNot Nothing Then connection.Dispose()
            End Try
        End Function

        Private Shared Function Fill(cmd As MySqlCommand, Optional query As String = Nothing) As DataSet
            If query IsNot Nothing Then cmd.CommandText = TSql.Translate(query)
            Dim ds As New DataSet
            Using adapter As New MySqlDataAdapter(cmd)
                adapter.Fill(ds)
            End Using
            Return ds
        End Function

        Private Shared Function FindKey(paramList As Dictionary(Of String, Object), name As String) As String
            Return paramList.Keys.FirstOrDefault(Function(k) k.TrimStart("@"c).Equals(name, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function FindValue(paramList As Dictionary(Of String, Object), name As String) As Object
            Dim key = FindKey(paramList, name)
            Return If(key Is Nothing, Nothing, paramList(key))
        End Function

        Private Shared Function ToDbValue(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If value.GetType().IsEnum Then Return Convert.ToInt32(value)
            Return value
        End Function

        Private Shared Function EntityValues(entity As Object) As Dictionary(Of String, Object)
            Dim values As New Dictionary(Of String, Object)
            For Each prop In entity.GetType().GetProperties()
                Dim value = prop.GetValue(entity)
                If value IsNot Nothing Then values(prop.Name) = value
            Next
            Return values
        End Function

        Private Shared Sub AddValues(cmd As MySqlCommand, values As Dictionary(Of String, Object))
            For Each v In values
                cmd.Parameters.AddWithValue("@" & v.Key, ToDbValue(v.Value))
            Next
        End Sub

        Private Shared Function PrimaryKey(cmd As MySqlCommand, table As String) As String
            cmd.CommandText = "SELECT COLUMN_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = @table AND COLUMN_KEY = 'PRI'"
            cmd.Parameters.AddWithValue("@table", table)
            Dim key = CStr(cmd.ExecuteScalar())
            cmd.Parameters.Clear()
            Return key
        End Function
    End Class

    ''' <summary>Rewrites the T-SQL forms that MariaDB lacks and the given SQL uses; string literals are never changed.</summary>
    Friend Module TSql
        Private ReadOnly TokenPattern As New Regex("'(?:[^']|'')*'|\d+(?=[A-Za-z_])|[A-Za-z_@#][\w@#$]*|\d+(?:\.\d+)?|\s+|.", RegexOptions.Singleline)
        Private ReadOnly StopWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "select", "from", "where", "and", "or", "as", "on", "then", "else", "end", "when", "case", "order", "group", "by",
            "inner", "left", "right", "join", "not", "in", "is", "like", "between", "set", "values", "having", "union", "top", "distinct"}

        Public Function Translate(sql As String) As String
            Dim tokens = TokenPattern.Matches(sql).Cast(Of Match)().Select(Function(m) m.Value).ToList()
            ' a number glued to a keyword ("2where") gets a blank
            For i = 0 To tokens.Count - 2
                If IsNumber(tokens(i)) AndAlso IsWord(tokens(i + 1)) Then tokens(i) &= " "
            Next
            Dim limit As String = Nothing
            Dim idx = 0
            While idx < tokens.Count
                Dim tok = tokens(idx)
                Dim nxt = NextToken(tokens, idx)
                If tok.Equals("GETDATE", StringComparison.OrdinalIgnoreCase) AndAlso nxt >= 0 AndAlso tokens(nxt) = "(" Then
                    tokens(idx) = "NOW"
                ElseIf tok.Equals("TOP", StringComparison.OrdinalIgnoreCase) AndAlso nxt >= 0 Then
                    ' TOP n / TOP(n) becomes LIMIT n at the end
                    Dim last = nxt
                    If tokens(nxt) = "(" Then last = CloseParen(tokens, nxt)
                    limit = String.Concat(tokens.GetRange(nxt, last - nxt + 1)).Trim("("c, ")"c, " "c)
                    tokens.RemoveRange(idx, last - idx + 1)
                    tokens.Insert(idx, " ")
                ElseIf (tok.Equals("ISNULL", StringComparison.OrdinalIgnoreCase) OrElse tok.Equals("CONVERT", StringComparison.OrdinalIgnoreCase)) AndAlso nxt >= 0 AndAlso tokens(nxt) = "(" Then
                    Dim args = SplitArgs(tokens, nxt)
                    If args.Count = 2 AndAlso tok.Equals("ISNULL", StringComparison.OrdinalIgnoreCase) Then
                        tokens(idx) = "IFNULL"
                    ElseIf args.Count = 2 AndAlso tok.Equals("CONVERT", StringComparison.OrdinalIgnoreCase) AndAlso args(0).Trim().StartsWith("VARCHAR", StringComparison.OrdinalIgnoreCase) Then
                        Dim close = CloseParen(tokens, nxt)
                        tokens.RemoveRange(idx, close - idx + 1)
                        tokens.Insert(idx, "CAST(" & Translate(args(1)) & " AS CHAR)")
                    End If
                ElseIf ConcatChain(tokens, idx) Then
                    Continue While
                End If
                idx += 1
            End While
            Dim result = String.Concat(tokens)
            If limit IsNot Nothing Then result = result.TrimEnd().TrimEnd(";"c) & " LIMIT " & limit
            Return result
        End Function

        ' A chain of operands joined by "+" of which one is a string literal becomes CONCAT(...).
        Private Function ConcatChain(tokens As List(Of String), start As Integer) As Boolean
            Dim operands As New List(Of String)
            Dim hasLiteral = False
            Dim pos = start
            Dim last = -1
            Do
                Dim operandEnd = PrimaryEnd(tokens, pos)
                If operandEnd < 0 Then Exit Do
                operands.Add(String.Concat(tokens.GetRange(pos, operandEnd - pos + 1)).Trim())
                If tokens(pos).StartsWith("'") Then hasLiteral = True
                last = operandEnd
                Dim plus = NextToken(tokens, operandEnd)
                If plus < 0 OrElse tokens(plus) <> "+" Then Exit Do
                pos = NextToken(tokens, plus)
                If pos < 0 Then Exit Do
            Loop
            If operands.Count < 2 OrElse Not hasLiteral Then Return False
            tokens.RemoveRange(start, last - start + 1)
            tokens.Insert(start, "CONCAT(" & String.Join(", ", operands.Select(Function(o) Translate(o))) & ")")
            Return True
        End Function

        ' The last token of the primary expression starting at pos: a literal, a number, a (qualified) name with
        ' an optional argument list, or a parenthesized expression; -1 when none starts there.
        Private Function PrimaryEnd(tokens As List(Of String), pos As Integer) As Integer
            Dim tok = tokens(pos)
            If tok.StartsWith("'") OrElse IsNumber(tok) Then Return pos
            If tok = "(" Then Return CloseParen(tokens, pos)
            If Not IsWord(tok) OrElse StopWords.Contains(tok) Then Return -1
            Dim last = pos
            While last + 2 < tokens.Count AndAlso tokens(last + 1) = "." AndAlso IsWord(tokens(last + 2))
                last += 2
            End While
            Dim nxt = NextToken(tokens, last)
            If nxt >= 0 AndAlso tokens(nxt) = "(" Then Return CloseParen(tokens, nxt)
            Return last
        End Function

        Private Function SplitArgs(tokens As List(Of String), open As Integer) As List(Of String)
            Dim args As New List(Of String)
            Dim depth = 0
            Dim current As New Text.StringBuilder
            For i = open + 1 To tokens.Count - 1
                If tokens(i) = "(" Then depth += 1
                If tokens(i) = ")" Then
                    If depth = 0 Then Exit For
                    depth -= 1
                End If
                If tokens(i) = "," AndAlso depth = 0 Then
                    args.Add(current.ToString())
                    current.Clear()
                Else
                    current.Append(tokens(i))
                End If
            Next
            args.Add(current.ToString())
            Return args
        End Function

        Private Function CloseParen(tokens As List(Of String), open As Integer) As Integer
            Dim depth = 0
            For i = open To tokens.Count - 1
                If tokens(i) = "(" Then depth += 1
                If tokens(i) = ")" Then depth -= 1
                If depth = 0 Then Return i
            Next
            Return tokens.Count - 1
        End Function

        Private Function NextToken(tokens As List(Of String), pos As Integer) As Integer
            For i = pos + 1 To tokens.Count - 1
                If tokens(i).Trim() <> "" Then Return i
            Next
            Return -1
        End Function

        Private Function IsWord(tok As String) As Boolean
            Return Char.IsLetter(tok(0)) OrElse tok(0) = "_"c
        End Function

        Private Function IsNumber(tok As String) As Boolean
            Return Char.IsDigit(tok(0))
        End Function
    End Module

End Namespace
