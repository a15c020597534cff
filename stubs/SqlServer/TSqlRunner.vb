' Part of the SQL Server stand-in (see Program.vb): turns the T-SQL that JalveTec sends into
' PostgreSQL and runs it statement by statement on one PostgreSQL connection.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' One statement's outcome: a result set (Columns and Rows) or only a row count.
''' </summary>
Public Class StatementResult
    Public Columns As New List(Of ResultColumn)
    Public Rows As New List(Of Object())
    Public Count As Long
    Public IsQuery As Boolean
End Class

Public Class ResultColumn
    Public Name As String
    Public Type As Type
    Public Scale As Integer
End Class

Public Class TSqlRunner

    Private ReadOnly _cnn As NpgsqlConnection
    Private _tran As NpgsqlTransaction

    ' IF NOT EXISTS (query) BEGIN statements END ELSE BEGIN statements END
    Private Shared ReadOnly IfNotExists As New Regex(
        "^\s*IF\s+NOT\s+EXISTS\s*\((?<cond>.*?)\)\s*BEGIN\b(?<then>.*?)\bEND\s+ELSE\s+BEGIN\b(?<else>.*)\bEND\s*;?\s*$",
        RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Public Sub New(cnn As NpgsqlConnection)
        _cnn = cnn
    End Sub

    Public ReadOnly Property InTransaction As Boolean
        Get
            Return _tran IsNot Nothing
        End Get
    End Property

    Public Sub BeginTransaction()
        _tran = _cnn.BeginTransaction()
    End Sub

    Public Sub EndTransaction(commit As Boolean)
        If _tran Is Nothing Then Return
        If commit Then _tran.Commit() Else _tran.Rollback()
        _tran.Dispose()
        _tran = Nothing
    End Sub

    ''' <summary>
    ''' Runs a batch, adding one result per statement to results. The first failing statement
    ''' throws; inside a transaction it is undone alone, as SQL Server leaves the transaction open.
    ''' </summary>
    Public Sub Run(sql As String, params As List(Of NpgsqlParameter), results As List(Of StatementResult))
        sql = Translate(sql)
        Dim m As Match = IfNotExists.Match(sql)
        If m.Success Then
            Dim test As New StatementResult
            Execute("SELECT EXISTS (" & m.Groups("cond").Value & ")", params, test)
            sql = If(CBool(test.Rows(0)(0)), m.Groups("else").Value, m.Groups("then").Value)
        End If
        For Each statement As String In SplitStatements(sql)
            Dim result As New StatementResult
            Execute(statement, params, result)
            results.Add(result)
        Next
    End Sub

    Private Sub Execute(statement As String, params As List(Of NpgsqlParameter), result As StatementResult)
        If _tran IsNot Nothing Then Using sp As New NpgsqlCommand("SAVEPOINT stmt", _cnn, _tran) : sp.ExecuteNonQuery() : End Using
        Try
            Using cmd As New NpgsqlCommand(statement, _cnn, _tran)
                For Each p As NpgsqlParameter In params
                    If Regex.IsMatch(statement, Regex.Escape(p.ParameterName) & "(?![\w])", RegexOptions.IgnoreCase) Then
                        cmd.Parameters.Add(p.Clone())
                    End If
                Next
                Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                    If reader.FieldCount > 0 Then
                        result.IsQuery = True
                        Dim schema = reader.GetColumnSchema()
                        For i As Integer = 0 To reader.FieldCount - 1
                            result.Columns.Add(New ResultColumn With {
                                .Name = reader.GetName(i),
                                .Type = reader.GetFieldType(i),
                                .Scale = If(schema(i).NumericScale, 4)})
                        Next
                        While reader.Read()
                            Dim row(reader.FieldCount - 1) As Object
                            reader.GetValues(row)
                            result.Rows.Add(row)
                        End While
                        result.Count = result.Rows.Count
                    Else
                        result.Count = Math.Max(reader.RecordsAffected, 0)
                    End If
                End Using
            End Using
        Catch
            If _tran IsNot Nothing Then Using sp As New NpgsqlCommand("ROLLBACK TO SAVEPOINT stmt", _cnn, _tran) : sp.ExecuteNonQuery() : End Using
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The T-SQL forms of JalveTec's schema in PostgreSQL: [names], INT IDENTITY(s,i), DATETIME,
    ''' getdate() and DEFAULT ... WITH VALUES (PostgreSQL fills existing rows with a new column's
    ''' default anyway). Text inside string literals is left alone.
    ''' </summary>
    Public Shared Function Translate(sql As String) As String
        Dim parts As String() = Regex.Split(sql, "('(?:[^']|'')*')")
        For i As Integer = 0 To parts.Length - 1 Step 2
            Dim s As String = parts(i)
            s = Regex.Replace(s, "\[([^\]]*)\]", "$1")
            s = Regex.Replace(s, "\bIDENTITY\s*\(\s*(\d+)\s*,\s*(\d+)\s*\)", "GENERATED BY DEFAULT AS IDENTITY (START WITH $1 INCREMENT BY $2)", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bDATETIME\b", "TIMESTAMP(3)", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bgetdate\s*\(\s*\)", "LOCALTIMESTAMP", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bWITH\s+VALUES\b", "", RegexOptions.IgnoreCase)
            parts(i) = s
        Next
        Return String.Concat(parts)
    End Function

    ''' <summary>
    ''' Splits a batch at the semicolons outside string literals, dropping empty statements.
    ''' </summary>
    Public Shared Function SplitStatements(sql As String) As List(Of String)
        Dim statements As New List(Of String)
        Dim current As New StringBuilder
        Dim inLiteral As Boolean = False
        For Each c As Char In sql
            If c = "'"c Then inLiteral = Not inLiteral
            If c = ";"c AndAlso Not inLiteral Then
                statements.Add(current.ToString())
                current.Clear()
            Else
                current.Append(c)
            End If
        Next
        statements.Add(current.ToString())
        Return statements.Where(Function(s) s.Trim() <> "").ToList()
    End Function

End Class
