' Stand-in for the maker's small helper libraries MyExtensionsTools, MyEnumTools, MyTools,
' InformationSecurityDefense and MySplitTools (ROC dates, number and flag text, HTML encoding,
' "year:code" values); not part of the product.
Namespace MyEnumTools
    Public Class EnumDate
        ''' <summary>How a ROC date is written: "1130105" (None) or "113/01/05" (Slash).</summary>
        Public Enum DateSplitSymbol
            None
            Slash
        End Enum
    End Class
End Namespace

Namespace MyExtensionsTools

    Public Module ExtenDate
        ''' <summary>A date ("2024/01/05") as a ROC date: "113/01/05" or "1130105"; "" when not a date.</summary>
        Public Function ToMyChineseDate(ByVal parDate As String, ByVal parSymbol As MyEnumTools.EnumDate.DateSplitSymbol) As String
            Dim dtmDate As Date
            If Not Date.TryParse(parDate, dtmDate) Then Return ""
            Dim strSymbol As String = If(parSymbol = MyEnumTools.EnumDate.DateSplitSymbol.Slash, "/", "")
            Return (dtmDate.Year - 1911) & strSymbol & dtmDate.ToString("MM") & strSymbol & dtmDate.ToString("dd")
        End Function

        ''' <summary>A ROC date written as parSymbol names back as "2024/01/05"; "" when empty or invalid.</summary>
        Public Function ToMyWesternDate(ByVal parRocDate As String, ByVal parSymbol As MyEnumTools.EnumDate.DateSplitSymbol) As String
            Dim strParts() As String
            parRocDate = Trim(parRocDate & "")
            If parSymbol = MyEnumTools.EnumDate.DateSplitSymbol.Slash Then
                strParts = parRocDate.Split("/"c)
            ElseIf parRocDate.Length > 4 Then
                strParts = {parRocDate.Substring(0, parRocDate.Length - 4), parRocDate.Substring(parRocDate.Length - 4, 2), parRocDate.Substring(parRocDate.Length - 2)}
            Else
                Return ""
            End If
            Dim intYear, intMonth, intDay As Integer
            If strParts.Length <> 3 OrElse Not Integer.TryParse(strParts(0), intYear) OrElse Not Integer.TryParse(strParts(1), intMonth) OrElse Not Integer.TryParse(strParts(2), intDay) Then Return ""
            If intYear < 1 OrElse intMonth < 1 OrElse intMonth > 12 OrElse intDay < 1 OrElse intDay > Date.DaysInMonth(intYear + 1911, intMonth) Then Return ""
            Return New Date(intYear + 1911, intMonth, intDay).ToString("yyyy/MM/dd")
        End Function
    End Module

    Public Module ExtenNum
        Public Function ToMyInteger(ByVal parValue As String) As Integer
            Dim intValue As Integer
            Integer.TryParse(parValue, intValue)
            Return intValue
        End Function
    End Module

    Public Module ExtenBoolean
        ''' <summary>"1", "Y" and "True" (any case) are True.</summary>
        Public Function ToMyBoolean(ByVal parValue As String) As Boolean
            Dim strValue As String = Trim(parValue & "").ToUpper
            Return strValue = "1" OrElse strValue = "Y" OrElse strValue = "TRUE"
        End Function
    End Module

End Namespace

Namespace MyTools
    Public Class BooleanTool
        Public Shared Function BooleanToString(ByVal parValue As Boolean) As String
            Return If(parValue, "1", "0")
        End Function
    End Class
End Namespace

Namespace InformationSecurityDefense
    Public Class Defense_XSS
        ''' <summary>
        ''' Mode 0 encodes only &lt; and &gt;: its results go into SQL text and parameters, so quotes stay.
        ''' Other modes HTML-encode the whole text.
        ''' </summary>
        Public Shared Function XSSHtmlEncode(ByVal parText As String, ByVal parMode As Integer) As String
            If parMode <> 0 Then Return HttpUtility.HtmlEncode(parText)
            Return (parText & "").Replace("<", "&lt;").Replace(">", "&gt;")
        End Function
    End Class
End Namespace

Namespace MySplitTools
    Public Class PlanOulCodeTool
        ''' <summary>"113:A1" gives year 113 and code "A1"; a value without ":" is all code, the year stays.</summary>
        Public Shared Sub SplitCode(ByVal parValue As String, ByRef parYear As Integer, ByRef parCode As String)
            Dim strParts() As String = (parValue & "").Split(":"c)
            If strParts.Length > 1 Then
                parYear = Val(strParts(0))
                parCode = strParts(1)
            Else
                parCode = strParts(0)
            End If
        End Sub
    End Class
End Namespace
