' Stand-in for the host framework's data source (ISH.XMLStructure.ISHDataSource).
' The host talks to SQL Server; this one talks to PostgreSQL through Npgsql (the package
' referenced in ISH.vbproj; the code runs alike on the 4.1 and 5.0 series).
' The plug-ins' T-SQL is kept as written: before a statement runs, Rewrite turns the few
' T-SQL forms PostgreSQL cannot parse into PostgreSQL ones, and stubs/db/compat.sql supplies
' the rest (isnull, len, + on text, rkv.GetAttValue, collation Latin1_General_CI_AS).
' Every call opens and closes its own connection (Npgsql pools them), so the data source may
' be used from several threads at once. An SQL error is logged and the call returns Nothing.

Imports System.Data.Common
Imports System.Text
Imports Npgsql

Namespace ISH.XMLStructure

    Public Class ISHDataSource

        Private ReadOnly m_ConnectionString As String

        Public Sub New(ByVal connectionString As String)
            m_ConnectionString = connectionString
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' A new connection on the connection string, not yet opened. The caller owns it.
        ''' </summary>
        Public ReadOnly Property Connection As DbConnection
            Get
                Return New NpgsqlConnection(m_ConnectionString)
            End Get
        End Property

        ''' <summary>
        ''' Runs a statement and returns its first result set; a statement without result set
        ''' gives an empty table. Nothing on an error.
        ''' </summary>
        Public Function RunQuery(ByVal sql As String, Optional ByVal params() As DbParameter = Nothing) As DataTable
            Return CType(Execute(sql, params, Function(cmd)
                                                  Dim dt As New DataTable()
                                                  Using adapter As New NpgsqlDataAdapter(cmd)
                                                      adapter.Fill(dt)
                                                  End Using
                                                  Return dt
                                              End Function), DataTable)
        End Function

        ''' <summary>
        ''' The first column of the first row; Nothing when there is no row (or on an error),
        ''' DBNull.Value when that value is NULL.
        ''' </summary>
        Public Function GetValue(ByVal sql As String) As Object
            Return Execute(sql, Nothing, Function(cmd) cmd.ExecuteScalar())
        End Function

        ''' <summary>
        ''' Runs a statement and returns the number of rows it changed; 0 on an error.
        ''' </summary>
        Public Function ExcecuteNonQuery(ByVal sql As String, ByVal params() As DbParameter) As Integer
            Return CInt(If(Execute(sql, params, Function(cmd) cmd.ExecuteNonQuery()), 0))
        End Function

        ''' <summary>
        ''' Runs the statement on a connection of its own through run; on an SQL error it logs and
        ''' gives Nothing.
        ''' </summary>
        Private Function Execute(ByVal sql As String, ByVal params() As DbParameter, ByVal run As Func(Of NpgsqlCommand, Object)) As Object
            Try
                Using conn As New NpgsqlConnection(m_ConnectionString)
                    conn.Open()
                    Using cmd As NpgsqlCommand = CreateCommand(conn, sql, params)
                        Return run(cmd)
                    End Using
                End Using
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                LogSqlError(sql, ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' A parameter for this data source. The name may be given with or without '@'; a value
        ''' of Nothing becomes DBNull.Value.
        ''' </summary>
        Public Function GetNewParameter(ByVal name As String, ByVal value As Object) As DbParameter
            If value Is Nothing Then value = DBNull.Value
            Return New NpgsqlParameter(name, value)
        End Function

        Private Shared Function CreateCommand(ByVal conn As NpgsqlConnection, ByVal sql As String, ByVal params() As DbParameter) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(Rewrite(sql), conn)
            If params IsNot Nothing Then
                For Each p As DbParameter In params
                    If p Is Nothing Then Continue For
                    ' Npgsql matches @name in the text with the name without its prefix.
                    Dim name As String = p.ParameterName
                    If name IsNot Nothing AndAlso (name.StartsWith("@") OrElse name.StartsWith(":")) Then
                        name = name.Substring(1)
                    End If
                    If cmd.Parameters.Contains(name) Then Continue For
                    Dim np As NpgsqlParameter = TryCast(p, NpgsqlParameter)
                    If np Is Nothing Then
                        np = New NpgsqlParameter(name, If(p.Value, DBNull.Value))
                    Else
                        ' A parameter may be passed to several commands; each gets its own copy.
                        np = np.Clone()
                        np.ParameterName = name
                    End If
                    cmd.Parameters.Add(np)
                Next
            End If
            Return cmd
        End Function

        Private Shared Sub LogSqlError(ByVal sql As String, ByVal ex As Exception)
            Global.ISH.LogHandler.LogError(GetType(ISHDataSource), "SQL error: " & ex.Message & vbNewLine & sql, ex)
        End Sub

#Region "T-SQL rewrite"

        Private Enum TokenKind
            Text            ' whitespace, operators, numbers and other characters
            Word            ' identifier or keyword, also @name
            Bracketed       ' [name]
            Literal         ' 'string', also N'string'
            Quoted          ' "name"
            Comment         ' -- to the end of the line, or /* */
            Dot
            OpenParen
            CloseParen
            Comma
        End Enum

        Private Structure Token
            Public Kind As TokenKind
            Public Text As String
            Public Sub New(ByVal kind As TokenKind, ByVal text As String)
                Me.Kind = kind
                Me.Text = text
            End Sub
        End Structure

        ''' <summary>
        ''' Rewrites T-SQL into PostgreSQL, outside string literals and comments only:
        ''' [name] becomes name; convert(type, expr[, style]) becomes cast(expr as type) with
        ''' nvarchar written as varchar (nested convert and parentheses inside expr are
        ''' handled); a four-part name server.db.schema.object (also [server].db.schema.object,
        ''' whose server part may contain dots) becomes schema.object. Nothing else changes.
        ''' </summary>
        Public Shared Function Rewrite(ByVal sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            Dim tokens As List(Of Token) = Tokenize(sql)
            Return RewriteRange(tokens, 0, tokens.Count)
        End Function

        Private Shared Function Tokenize(ByVal sql As String) As List(Of Token)
            Dim tokens As New List(Of Token)
            Dim i As Integer = 0
            Dim n As Integer = sql.Length
            While i < n
                Dim c As Char = sql(i)
                Dim start As Integer = i
                If c = "'"c Then
                    i = ScanQuoted(sql, i, "'"c)
                    tokens.Add(New Token(TokenKind.Literal, sql.Substring(start, i - start)))
                ElseIf c = """"c Then
                    i = ScanQuoted(sql, i, """"c)
                    tokens.Add(New Token(TokenKind.Quoted, sql.Substring(start, i - start)))
                ElseIf c = "["c Then
                    i = ScanQuoted(sql, i, "]"c)
                    tokens.Add(New Token(TokenKind.Bracketed, sql.Substring(start, i - start)))
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                    While i < n AndAlso sql(i) <> ControlChars.Cr AndAlso sql(i) <> ControlChars.Lf
                        i += 1
                    End While
                    tokens.Add(New Token(TokenKind.Comment, sql.Substring(start, i - start)))
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                    Dim e As Integer = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    i = If(e < 0, n, e + 2)
                    tokens.Add(New Token(TokenKind.Comment, sql.Substring(start, i - start)))
                ElseIf IsWordStart(c) Then
                    i += 1
                    While i < n AndAlso IsWordPart(sql(i))
                        i += 1
                    End While
                    tokens.Add(New Token(TokenKind.Word, sql.Substring(start, i - start)))
                ElseIf Char.IsDigit(c) Then
                    ' a number, with its decimal point and exponent, so "1.5" is no name chain
                    i += 1
                    While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "."c OrElse sql(i) = "_"c)
                        i += 1
                    End While
                    tokens.Add(New Token(TokenKind.Text, sql.Substring(start, i - start)))
                ElseIf c = "."c Then
                    i += 1
                    tokens.Add(New Token(TokenKind.Dot, "."))
                ElseIf c = "("c Then
                    i += 1
                    tokens.Add(New Token(TokenKind.OpenParen, "("))
                ElseIf c = ")"c Then
                    i += 1
                    tokens.Add(New Token(TokenKind.CloseParen, ")"))
                ElseIf c = ","c Then
                    i += 1
                    tokens.Add(New Token(TokenKind.Comma, ","))
                Else
                    i += 1
                    tokens.Add(New Token(TokenKind.Text, c.ToString()))
                End If
            End While
            Return tokens
        End Function

        ''' <summary>
        ''' Index after a quoted token that starts at i; a doubled closing character stays
        ''' inside. An unterminated token runs to the end.
        ''' </summary>
        Private Shared Function ScanQuoted(ByVal sql As String, ByVal i As Integer, ByVal closing As Char) As Integer
            Dim n As Integer = sql.Length
            i += 1
            While i < n
                If sql(i) = closing Then
                    If i + 1 < n AndAlso sql(i + 1) = closing Then
                        i += 2
                    Else
                        Return i + 1
                    End If
                Else
                    i += 1
                End If
            End While
            Return n
        End Function

        Private Shared Function IsWordStart(ByVal c As Char) As Boolean
            Return Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c
        End Function

        Private Shared Function IsWordPart(ByVal c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c
        End Function

        Private Shared Function IsNamePart(ByVal t As Token) As Boolean
            Return t.Kind = TokenKind.Word OrElse t.Kind = TokenKind.Bracketed OrElse t.Kind = TokenKind.Quoted
        End Function

        Private Shared Function RewriteRange(ByVal tokens As List(Of Token), ByVal first As Integer, ByVal last As Integer) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = first
            While i < last
                Dim t As Token = tokens(i)

                If t.Kind = TokenKind.Word AndAlso String.Equals(t.Text, "convert", StringComparison.OrdinalIgnoreCase) _
                    AndAlso Not PrecededByDot(tokens, first, i) Then
                    Dim open As Integer = NextSignificant(tokens, i + 1, last)
                    If open < last AndAlso tokens(open).Kind = TokenKind.OpenParen Then
                        Dim close As Integer = MatchingParen(tokens, open, last)
                        If close < last Then
                            Dim args As List(Of Integer) = TopLevelCommas(tokens, open, close)
                            If args.Count >= 1 Then
                                Dim typeText As String = RenderType(tokens, open + 1, args(0))
                                Dim exprEnd As Integer = If(args.Count >= 2, args(1), close)
                                Dim exprText As String = RewriteRange(tokens, args(0) + 1, exprEnd).Trim()
                                sb.Append("cast(").Append(exprText).Append(" as ").Append(typeText).Append(")")
                                i = close + 1
                                Continue While
                            End If
                        End If
                    End If
                End If

                If IsNamePart(t) AndAlso Not PrecededByDot(tokens, first, i) Then
                    ' a chain of names joined by dots, without blanks between them
                    Dim parts As New List(Of Integer) From {i}
                    Dim j As Integer = i
                    While j + 2 < last AndAlso tokens(j + 1).Kind = TokenKind.Dot AndAlso IsNamePart(tokens(j + 2))
                        j += 2
                        parts.Add(j)
                    End While
                    Dim keepFrom As Integer = If(parts.Count = 4, 2, 0)
                    For k As Integer = keepFrom To parts.Count - 1
                        If k > keepFrom Then sb.Append(".")
                        sb.Append(RenderName(tokens(parts(k))))
                    Next
                    i = j + 1
                    Continue While
                End If

                If t.Kind = TokenKind.Bracketed Then
                    sb.Append(RenderName(t))
                Else
                    sb.Append(t.Text)
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

        Private Shared Function PrecededByDot(ByVal tokens As List(Of Token), ByVal first As Integer, ByVal i As Integer) As Boolean
            Return i > first AndAlso tokens(i - 1).Kind = TokenKind.Dot
        End Function

        Private Shared Function NextSignificant(ByVal tokens As List(Of Token), ByVal i As Integer, ByVal last As Integer) As Integer
            While i < last AndAlso ((tokens(i).Kind = TokenKind.Text AndAlso tokens(i).Text.Trim().Length = 0) OrElse tokens(i).Kind = TokenKind.Comment)
                i += 1
            End While
            Return i
        End Function

        Private Shared Function MatchingParen(ByVal tokens As List(Of Token), ByVal open As Integer, ByVal last As Integer) As Integer
            Dim depth As Integer = 0
            For k As Integer = open To last - 1
                If tokens(k).Kind = TokenKind.OpenParen Then
                    depth += 1
                ElseIf tokens(k).Kind = TokenKind.CloseParen Then
                    depth -= 1
                    If depth = 0 Then Return k
                End If
            Next
            Return last
        End Function

        ''' <summary>Indexes of the commas at depth 1 between open and close.</summary>
        Private Shared Function TopLevelCommas(ByVal tokens As List(Of Token), ByVal open As Integer, ByVal close As Integer) As List(Of Integer)
            Dim result As New List(Of Integer)
            Dim depth As Integer = 0
            For k As Integer = open + 1 To close - 1
                Select Case tokens(k).Kind
                    Case TokenKind.OpenParen
                        depth += 1
                    Case TokenKind.CloseParen
                        depth -= 1
                    Case TokenKind.Comma
                        If depth = 0 Then result.Add(k)
                End Select
            Next
            Return result
        End Function

        ''' <summary>The type of a convert call, nvarchar written as varchar.</summary>
        Private Shared Function RenderType(ByVal tokens As List(Of Token), ByVal first As Integer, ByVal last As Integer) As String
            Dim sb As New StringBuilder()
            For k As Integer = first To last - 1
                Dim t As Token = tokens(k)
                Dim text As String = If(t.Kind = TokenKind.Bracketed, RenderName(t), t.Text)
                If t.Kind = TokenKind.Word OrElse t.Kind = TokenKind.Bracketed Then
                    If String.Equals(text, "nvarchar", StringComparison.OrdinalIgnoreCase) Then text = "varchar"
                End If
                sb.Append(text)
            Next
            Return sb.ToString().Trim()
        End Function

        ''' <summary>
        ''' A name part as PostgreSQL reads it: [name] loses its brackets (names that are no plain
        ''' identifier keep their spelling in double quotes); other parts stay as they are.
        ''' </summary>
        Private Shared Function RenderName(ByVal t As Token) As String
            If t.Kind <> TokenKind.Bracketed Then Return t.Text
            Dim inner As String = t.Text.Substring(1)
            If inner.EndsWith("]") Then inner = inner.Substring(0, inner.Length - 1)
            inner = inner.Replace("]]", "]")
            Dim plain As Boolean = inner.Length > 0 AndAlso (Char.IsLetter(inner(0)) OrElse inner(0) = "_"c)
            For Each c As Char In inner
                If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c) Then
                    plain = False
                    Exit For
                End If
            Next
            If plain Then Return inner
            Return """" & inner.Replace("""", """""") & """"
        End Function

#End Region

    End Class

End Namespace
