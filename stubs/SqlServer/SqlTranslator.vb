' Stand-in for SQL Server: turns the T-SQL the program sends into SQLite statements. It knows only
' what the program and its schema use: dbo. and TORTEVAN.dbo. prefixes, TOP n, GETDATE(), CONVERT,
' ISNUMERIC, LEN, LEFT, RIGHT, ISNULL, string + string, TRUNCATE TABLE, IDENTITY, and the queries
' SqlBulkCopy sends first (@@trancount, SET FMTONLY, sp_tablecollations).
Imports System.Globalization
Imports Mono.Data.Sqlite

Public Module SqlTranslator
    Private Const Options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    Private ReadOnly Rules As String(,) = {
        {"--[^\n]*", ""},
        {"\bN'", "'"},
        {"SET\s+FMTONLY\s+ON\s*;?\s*(.*?)\s*;?\s*SET\s+FMTONLY\s+OFF", "$1 LIMIT 0;"},
        {"exec\s+\S*sp_tablecollations_\d+\s+'(?:\[?dbo\]?\.)?\[?(\w+)\]?'",
         "SELECT cid + 1 AS colid, name, NULL AS tds_collation, NULL AS collation FROM pragma_table_info('$1')"},
        {"@@trancount", "0"},
        {"(\[?TORTEVAN\]?\.)?\[?dbo\]?\.", ""},
        {"\bTRUNCATE\s+TABLE\b", "DELETE FROM"},
        {"\bGETDATE\s*\(\s*\)", "datetime('now','localtime')"},
        {"\bCONVERT\s*\(\s*(\w+)\s*,", "SQL_CONVERT('$1',"},
        {"\bISNULL\s*\(", "IFNULL("},
        {"\bLEFT\s*\(", "SQL_LEFT("},
        {"\bRIGHT\s*\(", "SQL_RIGHT("},
        {"(?<=\)|'|\bEND)\s*\+\s*(?=SUBSTRING|SQL_LEFT|SQL_RIGHT|CASE\b|'|RTRIM|LTRIM)", " || "},
        {"\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER"}}

    Public Function Translate(text As String) As List(Of String)
        For i = 0 To Rules.GetLength(0) - 1
            text = Regex.Replace(text, Rules(i, 0), Rules(i, 1), Options)
        Next
        ' TOP n becomes LIMIT n at the end of its own SELECT (a subquery ends at its parenthesis).
        Dim top = Regex.Match(text, "\bTOP\s*\(?\s*(\d+)\s*\)?", Options)
        While top.Success
            text = text.Remove(top.Index, top.Length)
            Dim limit = " LIMIT " & top.Groups(1).Value & " "
            Dim last = ScopeEnd(text, top.Index)
            text = text.Insert(last, limit)
            top = Regex.Match(text, "\bTOP\s*\(?\s*(\d+)\s*\)?", Options)
        End While
        Dim statements As New List(Of String)
        Dim start = 0
        Do
            Dim last = ScopeEnd(text, start)
            If text.Substring(start, last - start).Trim() <> "" Then statements.Add(text.Substring(start, last - start))
            If last >= text.Length Then Exit Do
            start = last + 1
        Loop
        Return statements
    End Function

    ' The position of the ")" that closes the scope at 'start', of a ";" outside any
    ' parenthesis, or the end of the text; quoted strings are passed over.
    Private Function ScopeEnd(text As String, start As Integer) As Integer
        Dim depth = 0
        Dim quoted = False
        For i = start To text.Length - 1
            Dim c = text(i)
            If c = "'"c Then
                quoted = Not quoted
            ElseIf quoted Then
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                If depth = 0 Then Return i
                depth -= 1
            ElseIf c = ";"c AndAlso depth = 0 Then
                Return i
            End If
        Next
        Return text.Length
    End Function

    ' Values as SQLite stores them: bit as 0 or 1, dates as text that sorts and compares.
    Public Function ToSqlite(value As Object) As Object
        If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        Return value
    End Function

    Public Sub RegisterFunctions()
        For Each type In {GetType(IsNumericFunction), GetType(LenFunction), GetType(LeftFunction), GetType(RightFunction), GetType(ConvertFunction)}
            SqliteFunction.RegisterFunction(type)
        Next
    End Sub

    <SqliteFunction(Name:="ISNUMERIC", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class IsNumericFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return 0
            Dim text = Convert.ToString(args(0), CultureInfo.InvariantCulture).Trim()
            Dim number As Decimal
            Return If(Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, number) OrElse
                      {"+", "-", ".", "$", ","}.Contains(text), 1, 0)
        End Function
    End Class

    <SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class LenFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Convert.ToString(args(0), CultureInfo.InvariantCulture).TrimEnd(" "c).Length
        End Function
    End Class

    <SqliteFunction(Name:="SQL_LEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class LeftFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Dim text = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            ' A negative length gives an empty string here, where SQL Server's LEFT raises an
            ' error; SQL_RIGHT below does the same.
            Return text.Substring(0, Math.Max(0, Math.Min(CInt(args(1)), text.Length)))
        End Function
    End Class

    <SqliteFunction(Name:="SQL_RIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class RightFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Dim text = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            Dim count = Math.Max(0, Math.Min(CInt(args(1)), text.Length))
            Return text.Substring(text.Length - count)
        End Function
    End Class

    ' CONVERT(VARCHAR, date, 103) gives dd/mm/yyyy; CONVERT(datetime, text, style) reads
    ' yyyymmdd or any date text.
    <SqliteFunction(Name:="SQL_CONVERT", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Private Class ConvertFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(1)) Then Return DBNull.Value
            Dim text = Convert.ToString(args(1), CultureInfo.InvariantCulture).Trim()
            Dim value As Date
            ' Text is read as yyyyMMdd or by invariant-culture rules whatever the style, and any
            ' target that is not a char type is treated as a date, whereas SQL Server reads the
            ' text by the given style (103 as dd/mm/yyyy) and also converts to number types.
            If Not Date.TryParseExact(text, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, value) AndAlso
               Not Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then
                If CStr(args(0)).ToLowerInvariant().Contains("char") Then Return text
                Throw New FormatException("Conversion failed when converting date and/or time from character string.")
            End If
            If CStr(args(0)).ToLowerInvariant().Contains("char") AndAlso Convert.ToInt32(args(2)) = 103 Then
                Return value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            End If
            Return ToSqlite(value)
        End Function
    End Class
End Module
