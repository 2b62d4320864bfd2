Imports UsbKey

''' <summary>
''' Express, the where-clause builder of the account search, and StringToHex of key generation.
''' </summary>
Public Class ExpressTests

    Private Shared Function Filter(ByVal op As String, ByVal value As String) As String
        ' Builds the condition for field f from an operator code and a value. Each result is
        ' wrapped in spaced parentheses.
        Return New Express().getExpress("f", op, value)
    End Function

    <Fact>
    Public Sub OperatorsMakeTheirComparison()
        Assert.Equal(" ( f='a' ) ", Filter("Tj_e", "a"))
        Assert.Equal(" ( f<>'a' ) ", Filter("Tj_n", "a"))
        Assert.Equal(" ( f like 'a%' ) ", Filter("Tj_s", "a"))
        Assert.Equal(" ( f like '%a%' ) ", Filter("Tj_c", "a"))
        Assert.Equal(" ( f not like '%a%' ) ", Filter("Tj_k", "a"))
        Assert.Equal(" ( f<='a' ) ", Filter("Tj_m", "a"))
        ' Tj_d takes the value itself as the condition and ignores the field.
        Assert.Equal(" ( x=1 ) ", Filter("Tj_d", "x=1"))
        ' An empty value still compares with an empty string.
        Assert.Equal(" ( f='' ) ", Filter("Tj_e", ""))
    End Sub

    <Fact>
    Public Sub WordsJoinWithAndOrNotCommasQuotesAndParentheses()
        ' Or and commas both join alternatives with or, and not prefixes the next comparison.
        ' Double quotes keep a value with a space as one, parentheses nest, and a single quote is
        ' doubled.
        Assert.Equal(" ( f='a' or f='b' ) ", Filter("Tj_e", "a or b"))
        Assert.Equal(" ( f='a' or f='b' ) ", Filter("Tj_e", "a,b"))
        Assert.Equal(" ( f='a' and  not f='b' ) ", Filter("Tj_e", "a and not b"))
        Assert.Equal(" ( f='a b' ) ", Filter("Tj_e", """a b"""))
        Assert.Equal(" ( (f='a' or f='b' )  and f='c' ) ", Filter("Tj_e", "(a or b) and c"))
        Assert.Equal(" ( f='o''k' ) ", Filter("Tj_e", "o'k"))
    End Sub

    <Fact>
    Public Sub UnbalancedParenthesesAndMissingValuesAreRefused()
        ' Refusals are exceptions whose message starts with a fixed text: a missing or extra
        ' parenthesis, or with no value before it, and two values side by side.
        Assert.StartsWith("表达式括号不对称!左括号多。", Assert.ThrowsAny(Of Exception)(Function() Filter("Tj_e", "(a or b")).Message)
        Assert.StartsWith("表达式括号不对称! 右括号多。", Assert.ThrowsAny(Of Exception)(Function() Filter("Tj_e", "a)")).Message)
        Assert.StartsWith("'or'前面缺少数值!", Assert.ThrowsAny(Of Exception)(Function() Filter("Tj_e", "or a")).Message)
        Assert.StartsWith("两个数值相郊!", Assert.ThrowsAny(Of Exception)(Function() Filter("Tj_e", "a (b)")).Message)
    End Sub

    <Fact>
    Public Sub StringToHexReadsTwoDigitsPerByte()
        Dim bytes(2) As Byte
        ' After the &H prefix, two characters make one byte: 1A gives &H1A, and a lone 2 becomes
        ' the high half, &H20. Bytes beyond count stay 0.
        StringToHex(bytes, "&H1A2", 2)
        Assert.Equal(New Byte() {&H1A, &H20, 0}, bytes)
        ' Characters that are not hex digits add no value of their own, so Z1g yields &H1 followed
        ' by zeros.
        StringToHex(bytes, "Z1g", 3)
        Assert.Equal(New Byte() {&H1, 0, 0}, bytes)
    End Sub

End Class
