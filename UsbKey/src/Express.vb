''' <summary>
''' Turns a user search expression into a parenthesised SQL WHERE fragment for one field, with a
''' per-operand comparison chosen by an operator code. getExpress stores the field, code and text in
''' the shared fields and either builds a single condition or hands the text to dealExpress.
''' dealExpress pulls tokens one at a time from getOneWord, which uses getCharType to class each
''' character. It recurses into bracketed groups and passes each operand to SeleSearch, which
''' renders one comparison. For example, field F, code Tj_c and the text a,b yield " ( F like '%a%'
''' or F like '%b%' ) ".
''' </summary>
Public Class Express

#Region " 成员变量定义 "

	Private exp As String
	Private p As Integer

	Private fname As String
	Private [operator] As String
	''' <summary>
	''' Number of operands turned into conditions by the latest getExpress call; it is reset there
	''' before parsing.
	''' </summary>
	Private wordCount As Integer

#End Region

	''' <summary>
	''' getExpress方法
	''' </summary>
	''' <param name="fname">字段名称</param>
	''' <param name="operator">操作符</param>
	''' <param name="strExpress">表达式</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function getExpress(ByVal fname As String, ByVal [operator] As String, ByVal strExpress As String)
		'处理单词条件
		Me.fname = fname
		Me.[operator] = [operator]
		exp = strExpress
		wordCount = 0
		Dim retStr As String
		' Code Tj_d and an empty expression skip parsing, so the whole text becomes one operand.
		If [operator] = "Tj_d" Or strExpress = "" Then
			wordCount = 1
			retStr = SeleSearch(fname, [operator], strExpress)
		Else
			retStr = dealExpress(exp)
		End If
		' An empty result stays empty, so callers can tell that no condition was built.
		If retStr <> "" Then
			retStr = " ( " + retStr + " ) "
		End If
		Return retStr
	End Function

	Private Function dealExpress(ByVal exp As String) As String

		Dim pos, errpos As Integer
		Dim result As String
		Dim word, subword As String
		Dim leftBrackets As Integer
		Dim hasand As Boolean
		If exp.Length = 0 Then
			Return ""
		End If
		result = ""
		pos = 0
		hasand = False
		' hasand is True right after an operand or bracket group, and False after a joining word.
		' It rejects input such as "a b" or "and a".
		While pos < exp.Length
			word = getOneWord(exp, pos)
			' Doubling single quotes keeps a quote inside a keyword from ending the SQL literal.
			word = word.Replace("'", "''")
			Select Case word.ToLower()
				Case "("
					If hasand Then
						Throw New Exception("两个数值相郊!" + exp.Remove(0, pos - word.Length))
					End If
					' getOneWord has already consumed the "(", so the scan starts with one open
					' bracket and stops just past its matching ")".
					leftBrackets = 1
					subword = exp.Remove(0, pos)
					errpos = 0

					While errpos < subword.Length And Not leftBrackets = 0
						If subword.Substring(errpos, 1) = "(" Then
							leftBrackets = leftBrackets + 1
						End If
						If subword.Substring(errpos, 1) = ")" Then
							leftBrackets = leftBrackets - 1
						End If
						errpos = errpos + 1
					End While
					If Not leftBrackets = 0 Then
						Throw New Exception("表达式括号不对称!左括号多。" + exp.Remove(0, pos - word.Length))
					End If
					' errpos - 1 drops the closing bracket. For "(b,c) d", subword is "b,c) d",
					' errpos becomes 4, and "b,c" is parsed recursively.
					result = result + "(" + dealExpress(subword.Substring(0, errpos - 1)) + " ) "
					pos = pos + errpos
					hasand = True
				Case ")"
					Throw New Exception("表达式括号不对称! 右括号多。" + exp.Remove(0, pos - word.Length))
				Case "or", "and", "not"
					'or and not
					If hasand And word.ToLower = "not" Then
						Throw New Exception("两个数值相郊!" + exp.Remove(0, pos - word.Length))
					End If
					If Not hasand And (word.ToLower = "and" Or word.ToLower = "or") Then
						Throw New Exception("'" + word + "'前面缺少数值!" + exp.Remove(0, pos - word.Length))
					End If
					result = result + " " + word + " "
					hasand = False
				Case Else
					Dim strLen As Integer = result.Length
					' An operand that directly follows another may begin with a joining word, as
					' in "orb" read from "a or(b" style input. When a non-letter follows that
					' word, it is emitted as a keyword and its prefix is removed.
					If hasand Then
						If word.IndexOf("or") = 0 And word.Length > 2 Then
							If Not Char.IsLetter(CChar(word.Substring(2, 1))) Then
								result = result & " or "
								word = word.Remove(0, 2)
							End If
						End If
						If word.IndexOf("and") = 0 And word.Length > 3 Then
							If Not Char.IsLetter(CChar(word.Substring(3, 1))) Then
								result = result & " and "
								word = word.Remove(0, 3)
							End If
						End If
						If word.IndexOf("not") = 0 And word.Length > 3 Then
							If Not Char.IsLetter(CChar(word.Substring(3, 1))) Then
								result = result & " not "
								word = word.Remove(0, 3)
							End If
						End If
					End If
					If strLen = result.Length Then
						result = result + SeleSearch(fname, [operator], word)
						hasand = True
						wordCount = wordCount + 1
					Else
						' After a prefix is split off, pos is moved back by the rest of the word,
						' so that rest is read again as a token of its own.
						pos = pos - word.Length
						hasand = False
					End If
			End Select

		End While

		Return result
	End Function

	''' <summary>
	''' Reads one token starting at p and advances p past it and any whitespace before it. A token
	''' is a word, a single bracket, "or" for a comma, or the text inside double quotes.
	''' </summary>
	Private Function getOneWord(ByVal e As String, ByRef p As Integer) As String

		Dim flag As Boolean
		Dim i As Integer
		Dim ch As Char
		Dim this_type As Integer
		Dim subStr, word As String
		subStr = e.Remove(0, p)
		word = ""
		i = 0
		flag = False
		' Whitespace (type 5) matches no case, so the loop simply steps over it until a token
		' starts.
		While i < subStr.Length And Not flag
			ch = subStr.Substring(i, 1)
			this_type = getCharType(ch)
			Select Case this_type
				Case 0, 1
					' word
					While (this_type = 0 Or this_type = 1 Or CStr(ch) = "*") And i < subStr.Length
						word = word + ch
						i = i + 1
						If i < subStr.Length Then
							ch = subStr.Substring(i, 1)
							this_type = getCharType(ch)
						End If
					End While
					' Steps back onto the last word character, because the i + 1 at the end of the
					' loop will move past it again.
					i = i - 1
					flag = True
				Case 2
					word = word & CStr(ch)
					flag = True
				Case 3
					word = "or"
					flag = True
				Case 4
					i += 1
					If i >= subStr.Length Then
						Throw New Exception("表达式引号不对称!" + subStr)
					End If
					ch = subStr.Substring(i, 1)
					' Quoted text keeps spaces, brackets and commas as literal characters. The
					' closing quote is skipped by the i + 1 at the end of the loop.
					While getCharType(ch) <> 4 And i < subStr.Length
						word = word & CStr(ch)
						i = i + 1
						If i < subStr.Length Then
							ch = subStr.Substring(i, 1)
							this_type = getCharType(ch)
						End If
					End While
					If i >= subStr.Length Then
						i -= 1
					End If
					flag = True
			End Select
			i = i + 1
		End While
		p += i
		Return word
	End Function

	Private Function getCharType(ByVal c As Char) As Integer

		If Char.IsLetter(c) Then Return 0  'word

		If Char.IsDigit(c) Then Return 1  'word

		If c = "(" Or c = ")" Then Return 2

		If c = "," Then Return 3

		If c = """" Then Return 4

		If Char.IsWhiteSpace(c) Then Return 5  'between words
		' Any other symbol, such as % or *, counts as a word character, so it stays inside an
		' operand.
		Return 0
	End Function

	''' <summary>
	''' SeleSearch方法
	''' </summary>
	''' <param name="Field">字段名称</param>
	''' <param name="seTy">操作符</param>
	''' <param name="Keyword">输入的字符串或数字</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function SeleSearch(ByVal Field As String, ByVal seTy As String, ByVal Keyword As String) As String

		Dim strWhere As String
		Select Case seTy
			'完全匹配
			Case "Tj_e"
				strWhere = Field & "=" & "'" & Keyword & "'"
				'不匹配
			Case "Tj_n"
				strWhere = Field & "<>" & "'" & Keyword & "'"
				'起始匹配
			Case "Tj_s"
				strWhere = Field & " like " & "'" & Keyword & "%'"
				'包含匹配
			Case "Tj_c"
				strWhere = Field & " like " & "'%" & Keyword & "%'"
			Case "Tj_k"
				strWhere = Field & " not like " & "'%" & Keyword & "%'"
				'小于
			Case "Tj_l"
				strWhere = Field & "<" & "'" & Keyword & "'"
				'大于
			Case "Tj_g"
				strWhere = Field & ">" & "'" & Keyword & "'"
				'小于等于
			Case "Tj_m"
				strWhere = Field & "<=" & "'" & Keyword & "'"
				'大于等于
			Case "Tj_h"
				strWhere = Field & ">=" & "'" & Keyword & "'"
			Case "Tj_d"
				' Tj_d inserts the keyword as it is, with no field and no quoting.
				strWhere = Keyword
			Case Else
				' An unknown code is itself placed between the field and the quoted keyword as the
				' comparison operator.
				strWhere = Field & seTy & "'" & Keyword & "'"
		End Select
		Return strWhere
	End Function

End Class
