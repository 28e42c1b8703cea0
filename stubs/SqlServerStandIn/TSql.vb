' Stand-in for SQL Server: turns T-SQL text into PostgreSQL text (a small token rewriter, not a parser); not part of the product.
Imports System.Collections.Concurrent
Imports System.Text

Module TSql
    ' lower-case name -> the spelling last seen in any SQL text, to name result columns
    Public ReadOnly Spellings As New ConcurrentDictionary(Of String, String)
    ReadOnly Replacements As New Dictionary(Of String, String) From {{"nvarchar", "varchar"}, {"datetime", "timestamp"}, {"isnull", "COALESCE"}}

    Function ColumnName(ByVal parName As String) As String
        Dim strSpelling As String = Nothing
        Return If(Spellings.TryGetValue(parName, strSpelling), strSpelling, parName)
    End Function

    Function LowerAscii(ByVal parText As String) As String ' lower-cases ASCII letters only
        Dim chrText = parText.ToCharArray()
        For intIndex = 0 To chrText.Length - 1
            If chrText(intIndex) >= "A"c AndAlso chrText(intIndex) <= "Z"c Then chrText(intIndex) = ChrW(AscW(chrText(intIndex)) + 32)
        Next
        Return New String(chrText)
    End Function

    Sub NoteSpelling(ByVal parName As String)
        If parName <> "" AndAlso parName(0) <> "@"c AndAlso Not Char.IsDigit(parName(0)) Then Spellings(LowerAscii(parName)) = parName
    End Sub

    Function IsWordChar(ByVal parChar As Char) As Boolean
        Return Char.IsLetterOrDigit(parChar) OrElse "_@#$".Contains(parChar)
    End Function

    Function IsBlank(ByVal parToken As String) As Boolean
        Return Char.IsWhiteSpace(parToken(0)) OrElse parToken.StartsWith("--") OrElse parToken.StartsWith("/*")
    End Function

    ' value of a token for comparisons: quotes dropped, lower case
    Function TokenValue(ByVal parToken As String) As String
        Return LowerAscii(parToken.Trim(""""c))
    End Function

    ''' <summary>Splits T-SQL text into tokens (blanks and comments kept), noting each name's spelling.</summary>
    Function Tokenize(ByVal parSql As String) As List(Of String)
        Dim colTokens As New List(Of String), intStart = 0, intLength = parSql.Length
        While intStart < intLength
            Dim chrCurrent = parSql(intStart), intEnd = intStart + 1, chrNext = If(intEnd < intLength, parSql(intEnd), " "c)
            If Char.IsWhiteSpace(chrCurrent) Then
                While intEnd < intLength AndAlso Char.IsWhiteSpace(parSql(intEnd)) : intEnd += 1 : End While
            ElseIf chrCurrent = "-"c AndAlso chrNext = "-"c Then
                intEnd = parSql.IndexOf(vbLf, intStart) : If intEnd < 0 Then intEnd = intLength
            ElseIf chrCurrent = "/"c AndAlso chrNext = "*"c Then
                intEnd = parSql.IndexOf("*/", intStart + 2) + 2 : If intEnd < 2 Then intEnd = intLength
            ElseIf chrCurrent = "'"c OrElse ((chrCurrent = "N"c OrElse chrCurrent = "n"c) AndAlso chrNext = "'"c) Then
                If chrCurrent <> "'"c Then intStart = intEnd : intEnd += 1 ' N'..' -> '..'
                Do
                    intEnd = parSql.IndexOf("'"c, intEnd) + 1
                    If intEnd = 0 Then intEnd = intLength : Exit Do
                    If intEnd < intLength AndAlso parSql(intEnd) = "'"c Then intEnd += 1 Else Exit Do
                Loop
            ElseIf chrCurrent = "["c OrElse chrCurrent = """"c Then
                ' A bracketed or double-quoted name ends at the first ] or " here, unlike SQL
                ' Server, where ]] or "" inside the name stands for one literal character.
                intEnd = parSql.IndexOf(If(chrCurrent = "["c, "]"c, """"c), intEnd) + 1 : If intEnd = 0 Then intEnd = intLength
                Dim strName = parSql.Substring(intStart + 1, Math.Max(intEnd - intStart - 2, 0))
                NoteSpelling(strName) : colTokens.Add("""" & LowerAscii(strName) & """") : intStart = intEnd : Continue While
            ElseIf IsWordChar(chrCurrent) Then
                While intEnd < intLength AndAlso IsWordChar(parSql(intEnd)) : intEnd += 1 : End While
                NoteSpelling(parSql.Substring(intStart, intEnd - intStart))
            End If
            colTokens.Add(parSql.Substring(intStart, intEnd - intStart)) : intStart = intEnd
        End While
        Return colTokens
    End Function

    Function NextNonBlank(ByVal parTokens As List(Of String), ByVal parIndex As Integer) As Integer
        parIndex += 1
        While parIndex < parTokens.Count AndAlso IsBlank(parTokens(parIndex)) : parIndex += 1 : End While
        Return parIndex
    End Function

    Function ValueAt(ByVal parTokens As List(Of String), ByVal parIndex As Integer) As String
        Return If(parIndex < parTokens.Count, TokenValue(parTokens(parIndex)), "")
    End Function

    ''' <summary>T-SQL tokens -> PostgreSQL text; parSubstitutes maps @parameters to replacement text.</summary>
    Function TranslateTokens(ByVal parTokens As List(Of String), Optional ByVal parSubstitutes As Dictionary(Of String, String) = Nothing) As String
        Dim objText As New StringBuilder, intIndex = 0
        While intIndex < parTokens.Count
            Dim strWord = TokenValue(parTokens(intIndex)), intNext = NextNonBlank(parTokens, intIndex), strReplacement As String = Nothing
            If strWord = "dbo" AndAlso ValueAt(parTokens, intNext) = "." Then
                intIndex = intNext + 1 : Continue While
            ElseIf (strWord = "varchar" OrElse strWord = "nvarchar") AndAlso ValueAt(parTokens, intNext) = "(" AndAlso ValueAt(parTokens, NextNonBlank(parTokens, intNext)) = "max" Then
                objText.Append("text") : intIndex = NextNonBlank(parTokens, NextNonBlank(parTokens, intNext)) + 1 : Continue While
            ElseIf strWord = "identity" Then
                objText.Append("GENERATED BY DEFAULT AS IDENTITY") : intIndex += 1
                ' The seed and increment in parentheses are skipped, so numbering follows
                ' PostgreSQL's default start of 1, unlike SQL Server, which starts at the given
                ' seed.
                If ValueAt(parTokens, intNext) = "(" Then intIndex = parTokens.IndexOf(")", intNext) + 1
                Continue While
            ElseIf parSubstitutes IsNot Nothing AndAlso parSubstitutes.TryGetValue(strWord, strReplacement) Then
                objText.Append(strReplacement)
            ElseIf parTokens(intIndex)(0) <> """"c AndAlso Replacements.TryGetValue(strWord, strReplacement) Then
                objText.Append(strReplacement)
            Else
                objText.Append(parTokens(intIndex))
            End If
            intIndex += 1
        End While
        Return objText.ToString()
    End Function

    ' splits on parSeparator tokens outside parentheses
    Function SplitTokens(ByVal parTokens As List(Of String), ByVal parSeparator As String) As List(Of List(Of String))
        Dim colParts As New List(Of List(Of String)) From {New List(Of String)}, intDepth = 0
        For Each strToken In parTokens
            If strToken = "(" Then intDepth += 1
            If strToken = ")" Then intDepth -= 1
            If strToken = parSeparator AndAlso intDepth = 0 Then colParts.Add(New List(Of String)) Else colParts.Last().Add(strToken)
        Next
        Return colParts
    End Function

    Function NonBlankValues(ByVal parTokens As List(Of String)) As List(Of String)
        Return parTokens.Where(Function(strToken) Not IsBlank(strToken)).Select(Function(strToken) TokenValue(strToken)).ToList()
    End Function

    ''' <summary>One T-SQL batch -> PostgreSQL statements.</summary>
    Function TranslateBatch(ByVal parSql As String) As List(Of String)
        Dim colTokens = Tokenize(parSql), colWords = NonBlankValues(colTokens), colStatements As New List(Of String)
        If colWords.Count > 1 AndAlso colWords(0) = "create" AndAlso {"function", "proc", "procedure"}.Contains(colWords(1)) Then Return TranslateRoutine(colTokens)
        ' Statements are split only at semicolons here, unlike SQL Server, which also runs
        ' consecutive statements that have no semicolon between them.
        For Each colStatement In SplitTokens(colTokens, ";")
            colWords = NonBlankValues(colStatement)
            ' SET and USE statements are dropped without effect, unlike SQL Server, which applies
            ' them to the session.
            If colWords.Count = 0 OrElse colWords(0) = "set" OrElse colWords(0) = "use" Then Continue For
            colStatements.Add(TranslateTokens(colStatement))
        Next
        Return colStatements
    End Function

    ''' <summary>CREATE FUNCTION f(@p type) RETURNS TABLE AS RETURN (select) | CREATE PROC p @a type, ... AS statements</summary>
    Function TranslateRoutine(ByVal parTokens As List(Of String)) As List(Of String)
        Dim intKind = NextNonBlank(parTokens, NextNonBlank(parTokens, -1)), intName = NextNonBlank(parTokens, intKind)
        If ValueAt(parTokens, intName) = "dbo" Then intName = NextNonBlank(parTokens, NextNonBlank(parTokens, intName))
        Dim bolIsFunction = ValueAt(parTokens, intKind) = "function", intParamStart = NextNonBlank(parTokens, intName), intParamEnd As Integer, intDepth = 0, intBodyStart As Integer
        ' parameters: tokens intParamStart to intParamEnd (exclusive); body from intBodyStart
        If bolIsFunction Then
            intParamEnd = intParamStart
            Do : If parTokens(intParamEnd) = "(" Then intDepth += 1
                If parTokens(intParamEnd) = ")" Then intDepth -= 1
                intParamEnd += 1
            Loop Until intDepth = 0
            intParamStart += 1 : intParamEnd -= 1 : intBodyStart = intParamEnd
        Else
            intParamEnd = intParamStart
            While intParamEnd < parTokens.Count AndAlso Not (ValueAt(parTokens, intParamEnd) = "as" AndAlso intDepth = 0)
                If parTokens(intParamEnd) = "(" Then intDepth += 1
                If parTokens(intParamEnd) = ")" Then intDepth -= 1
                intParamEnd += 1
            End While
            intBodyStart = intParamEnd + 1
            If ValueAt(parTokens, intParamStart) = "(" Then intParamStart += 1 : intParamEnd = parTokens.LastIndexOf(")", intParamEnd)
        End If
        ' colNullArgs: @p -> NULL::type (for the row view); colPositionalArgs: @p -> $n (in the function body)
        Dim colParamDefs As New List(Of String), colNullArgs As New Dictionary(Of String, String), colPositionalArgs As New Dictionary(Of String, String)
        For Each colParam In SplitTokens(parTokens.GetRange(intParamStart, Math.Max(intParamEnd - intParamStart, 0)), ",")
            Dim colParamTokens = colParam.Where(Function(strToken) Not IsBlank(strToken)).ToList()
            If colParamTokens.Count = 0 Then Continue For
            ' A default after = is discarded, so the PostgreSQL parameter has no default and
            ' callers must pass it, unlike SQL Server, where a parameter with a default may be
            ' omitted.
            Dim intEquals = colParamTokens.IndexOf("="), strType = TranslateTokens(colParamTokens.GetRange(1, If(intEquals > 0, intEquals, colParamTokens.Count) - 1)).Trim()
            colParamDefs.Add(colParamTokens(0).Substring(1) & " " & strType)
            colNullArgs(TokenValue(colParamTokens(0))) = "NULL::" & strType : colPositionalArgs(TokenValue(colParamTokens(0))) = "$" & colParamDefs.Count
        Next
        Dim colBody = parTokens.GetRange(intBodyStart, parTokens.Count - intBodyStart), colBodyWords = NonBlankValues(colBody),
            strFuncName = TranslateTokens(parTokens.GetRange(intName, 1)), strSignature = strFuncName & "(" & String.Join(", ", colParamDefs) & ")"
        If bolIsFunction Then
            Dim intReturn = colBody.FindIndex(Function(strToken) TokenValue(strToken) = "return")
            colBody = colBody.GetRange(intReturn + 1, colBody.Count - intReturn - 1)
            Dim intFirst = colBody.FindIndex(Function(strToken) Not IsBlank(strToken)), intLast = colBody.FindLastIndex(Function(strToken) Not IsBlank(strToken))
            If colBody(intFirst) = "(" AndAlso colBody(intLast) = ")" Then colBody = colBody.GetRange(intFirst + 1, intLast - intFirst - 1)
            Dim strView = """" & TokenValue(strFuncName) & "__row"""
            Return New List(Of String) From {"CREATE VIEW " & strView & " AS " & TranslateTokens(colBody, colNullArgs),
                "CREATE FUNCTION " & strSignature & " RETURNS SETOF " & strView & " LANGUAGE sql STABLE AS $tsql$ " & TranslateTokens(colBody, colPositionalArgs) & " $tsql$"}
        End If
        If colBodyWords.Count > 1 AndAlso colBodyWords(0) = "begin" AndAlso colBodyWords.Last() = "end" Then
            Dim intBegin = colBody.FindIndex(Function(strToken) TokenValue(strToken) = "begin"), intEnd = colBody.FindLastIndex(Function(strToken) TokenValue(strToken) = "end")
            colBody = colBody.GetRange(intBegin + 1, intEnd - intBegin - 1)
        End If
        ' a PostgreSQL function returning the rows its statements changed (ExecuteNonQuery's count)
        Dim objPlpgsql As New StringBuilder("#variable_conflict use_column" & vbLf & "DECLARE ts_n bigint := 0; ts_c bigint; BEGIN ")
        For Each colStatement In SplitTokens(colBody, ";")
            colBodyWords = NonBlankValues(colStatement)
            ' SET statements in the body, SET NOCOUNT ON among them, are dropped, so each
            ' statement's row count is still added to the total, unlike SQL Server, where NOCOUNT
            ' ON stops the counts being reported.
            If colBodyWords.Count = 0 OrElse colBodyWords(0) = "set" Then Continue For
            objPlpgsql.Append(TranslateTokens(colStatement, colPositionalArgs) & "; GET DIAGNOSTICS ts_c = ROW_COUNT; ts_n := ts_n + ts_c; ")
        Next
        Return New List(Of String) From {"CREATE FUNCTION " & strSignature & " RETURNS bigint LANGUAGE plpgsql AS $tsql$ " & objPlpgsql.ToString() & "RETURN ts_n; END $tsql$"}
    End Function
End Module
