' Part of the SQL Server stand-in (see OleDb.vb): turns the T-SQL the provider sends into SQLite.
Imports System.Text
Imports System.Text.RegularExpressions

Friend Module TSql

    ' A quoted string, a bracketed name, a name with its dots, a number, white space, or one character.
    Private ReadOnly Tokens As New Regex("'(?:[^']|'')*'|\[[^\]]*\]|[A-Za-z_@#][\w@#$]*(?:\.[A-Za-z_][\w$]*)*|\d+|\s+|.", RegexOptions.Singleline)
    ' A select-list item "name = expression", after an optional DISTINCT or ALL.
    Private ReadOnly NamedItem As New Regex("^(\s*(?:(?:distinct|all)\s+)?)([A-Za-z_]\w*)\s*=(?!=)\s*(.*?)(\s*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)

    Public Function ToSQLite(ByVal sql As String) As String
        Dim t As New List(Of String)
        For Each m As Match In Tokens.Matches(sql)
            t.Add(m.Value)
        Next
        Dim i As Integer = 0
        Dim result As New StringBuilder
        ' A stray ")" is passed on for SQLite to report.
        Do
            result.Append(Translate(t, i, False))
            If i < t.Count Then result.Append(t(i))
            i += 1
        Loop While i < t.Count
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Translates the tokens from i up to the ")" that closes this level, or a "," there when
    ''' stopAtComma is set, and leaves i on that token.
    ''' </summary>
    Private Function Translate(ByVal t As List(Of String), ByRef i As Integer, ByVal stopAtComma As Boolean) As String
        Dim done As New StringBuilder
        Dim item As StringBuilder = Nothing ' the select-list item being read, when in a select list
        While i < t.Count AndAlso t(i) <> ")" AndAlso Not (stopAtComma AndAlso t(i) = ",")
            Dim word As String = t(i).ToLowerInvariant()
            Dim text As String = t(i)
            If word = "(" Then
                i += 1
                text = "(" & Translate(t, i, False) & ")"
            ElseIf IsFunction(word) AndAlso NextToken(t, i) = "(" Then
                i = t.IndexOf("(", i) + 1
                Dim args As New List(Of String)
                Do
                    args.Add(Translate(t, i, True))
                    i += 1
                Loop While i <= t.Count AndAlso t(i - 1) = ","
                i -= 1
                text = CallOf(word, args)
            ElseIf word.Split("."c).Length = 3 Then
                ' database.owner.object: the owner is left out, and master is attached under its name.
                Dim parts() As String = text.Split("."c)
                text = parts(0) & "." & parts(2)
            End If

            If item IsNot Nothing AndAlso (word = "," OrElse word = "from") Then
                done.Append(NamedItem.Replace(item.ToString(), "$1$3 AS $2$4")).Append(text)
                item = If(word = ",", New StringBuilder, Nothing)
            ElseIf item IsNot Nothing Then
                item.Append(text)
            Else
                done.Append(text)
                If word = "select" Then item = New StringBuilder
            End If
            i += 1
        End While
        If item IsNot Nothing Then done.Append(NamedItem.Replace(item.ToString(), "$1$3 AS $2$4"))
        Return done.ToString()
    End Function

    Private Function IsFunction(ByVal word As String) As Boolean
        Return Array.IndexOf(New String() {"isnull", "convert", "object_id", "object_name", "user_name", "index_col"}, word) >= 0
    End Function

    Private Function NextToken(ByVal t As List(Of String), ByVal i As Integer) As String
        Do
            i += 1
        Loop While i < t.Count AndAlso t(i).Trim() = ""
        Return If(i < t.Count, t(i), "")
    End Function

    ''' <summary>
    ''' The T-SQL functions, computed from the catalog tables. Each lookup reads a derived table
    ''' whose columns are named apart, so an argument naming a column of the calling query is not
    ''' taken for a column of the lookup.
    ''' </summary>
    Private Function CallOf(ByVal name As String, ByVal args As List(Of String)) As String
        Select Case name
            Case "isnull"
                Return "ifnull(" & String.Join(",", args) & ")"
            Case "convert"
                If args(0).Trim().ToLowerInvariant() <> "bit" Then Throw New NotSupportedException("convert to " & args(0))
                Return "((" & args(1) & ") <> 0)"
            Case "object_id"
                ' A bracketed name is looked up without its brackets.
                Return "(SELECT tsql_id FROM (SELECT id AS tsql_id, name AS tsql_name FROM sysobjects) WHERE tsql_name = trim(" & args(0) & ", '[]'))"
            Case "object_name"
                Return "(SELECT tsql_name FROM (SELECT id AS tsql_id, name AS tsql_name FROM sysobjects) WHERE tsql_id = " & args(0) & ")"
            Case "user_name"
                Return "(SELECT tsql_name FROM (SELECT uid AS tsql_id, name AS tsql_name FROM sysusers) WHERE tsql_id = " & args(0) & ")"
            Case Else ' index_col(table, index id, key position)
                Return "(SELECT tsql_name FROM (SELECT k.id AS tsql_id, k.indid AS tsql_indid, k.keyno AS tsql_keyno, c.name AS tsql_name " &
                       "FROM sysindexkeys k, syscolumns c WHERE c.id = k.id AND c.colid = k.colid) " &
                       "WHERE tsql_id = " & CallOf("object_id", args) & " AND tsql_indid = " & args(1) & " AND tsql_keyno = " & args(2) & ")"
        End Select
    End Function

End Module
