Option Compare Text
Imports System
Imports System.Text
Imports Foxtable.Util
Imports Foxtable
Imports System.Diagnostics
Imports System.Windows.Forms

''' <summary>
''' Holds module-wide public state and stateless conversion helpers. With Option Compare Text,
''' string operators (=, &lt;, &gt;, Select Case) in this module ignore case, while String.CompareTo
''' in GetGbkX does its own culture-sensitive comparison.
''' </summary>
Public Module UserCode
#Region "企业法务系统"
  Public opr As String  '操作员(做单)
  Public fp As String  '领票人
  Public login As String '当前登录用户(不一定是财务)
  Public _qx, _UserName, _UserGroup, _dataqx As String
  Public pay As String

#End Region

#Region "M函数"
#Region "通过汉字获得字母"
  ''' <summary>
  ''' 获取一个汉字的拼音,例如：“中”的拼音“ZHONG”
  ''' </summary>
  ''' <param name="Val"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetPY(ByVal Val As String, Optional ByVal Initial As Boolean = False) As String
    ' Initial=True skips the per-character lookup and returns only one initial letter per
    ' character from GetPY2.
    If Initial Then
      Return GetPY2(Val)
    End If
    Dim c As Char
    Dim PyVal As String
    Dim strVal As String = ""
    For Each c In Val
      ' Only letters with a negative Asc code go through chs2py.convert. Everything else,
      ' including ASCII letters and digits, is copied through unchanged.
      If Char.IsLetter(c) AndAlso Asc(c) < 0 Then
        ' A space goes before each looked-up character once the output is non-empty, so "a中"
        ' starts with "a " and consecutive characters stay separated. No trailing space is added.
        If strVal > "" Then strVal += " "
        PyVal = chs2py.convert(c)
        If PyVal > "" Then
          strVal += PyVal
        Else
          strVal += c
        End If
      Else
        strVal += c
      End If
    Next
    Return strVal
  End Function

  Public Function GetPY2(ByVal strWords As String) As String '汉字转拼音首字母
    '检索
    Dim intIndex As Integer
    Dim strWord As String
    Dim returnVal As String = ""

    strWord = ""
    ' GetGbkX always returns exactly one character, either a letter or the input itself, so the
    ' result has the same length as the input.
    For intIndex = 0 To strWords.Length - 1
      strWord = strWords.Substring(intIndex, 1)
      returnVal += GetGbkX(strWord)
    Next
    Return returnVal
  End Function

  ''' <summary>
  ''' Walks an ordered list of boundary characters, and the first boundary the character sorts
  ''' before decides the letter. Characters sorting before the first boundary, or at or after the
  ''' last, come back unchanged. No branch yields I, U or V. Because CompareTo is culture-sensitive,
  ''' the result depends on the current culture's sort order.
  ''' </summary>
  Private Function GetGbkX(ByVal str As String) As String
    If str.CompareTo("吖") < 0 Then
      Return str
    ElseIf str.CompareTo("八") < 0 Then
      Return "A"
    ElseIf str.CompareTo("嚓") < 0 Then
      Return "B"
    ElseIf str.CompareTo("咑") < 0 Then
      Return "C"
    ElseIf str.CompareTo("妸") < 0 Then
      Return "D"
    ElseIf str.CompareTo("发") < 0 Then
      Return "E"
    ElseIf str.CompareTo("旮") < 0 Then
      Return "F"
    ElseIf str.CompareTo("铪") < 0 Then
      Return "G"
    ElseIf str.CompareTo("讥") < 0 Then
      Return "H"
    ElseIf str.CompareTo("咔") < 0 Then
      Return "J"
    ElseIf str.CompareTo("垃") < 0 Then
      Return "K"
    ElseIf str.CompareTo("嘸") < 0 Then
      Return "L"
    ElseIf str.CompareTo("拏") < 0 Then
      Return "M"
    ElseIf str.CompareTo("噢") < 0 Then
      Return "N"
    ElseIf str.CompareTo("妑") < 0 Then
      Return "O"
    ElseIf str.CompareTo("七") < 0 Then
      Return "P"
    ElseIf str.CompareTo("亽") < 0 Then
      Return "Q"
    ElseIf str.CompareTo("仨") < 0 Then
      Return "R"
    ElseIf str.CompareTo("他") < 0 Then
      Return "S"
    ElseIf str.CompareTo("哇") < 0 Then
      Return "T"
    ElseIf str.CompareTo("夕") < 0 Then
      Return "W"
    ElseIf str.CompareTo("丫") < 0 Then
      Return "X"
    ElseIf str.CompareTo("帀") < 0 Then
      Return "Y"
    ElseIf str.CompareTo("咗") < 0 Then
      Return "Z"
    Else
      Return str
    End If
  End Function
#End Region

#Region "分数近似值"
  ''' <summary>
  ''' 根据小数计算分数
  ''' </summary>
  ''' <param name="V">小数值</param>
  ''' <param name="Precision">近似值的精度，例如0.001表示近似程度为1/1000</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Fract(ByVal V As Double, Optional ByVal Precision As Double = 0.001) As String
    Const MaxIterate As Long = 30 '迭代次数不要超过30
    Const min As Double = 0.000001 '误差如果小于1.0e-6，认为已经足够近似了
    Dim upIter As Long
    Dim Iterate As Long
    Dim downIter As Long
    Dim upDenom As Long
    Dim Denom As Long
    Dim downDenom As Long
    Dim r As Double
    Dim a As Long
    Dim i As Long
    r = V
    upIter = 1
    downIter = 0
    Iterate = 0
    upDenom = 0
    downDenom = 1
    Denom = 0
    ' Builds continued-fraction convergents of V: a is the next partial quotient, and each new
    ' numerator or denominator is a times the latest one plus the one before it. There are at most
    ' 31 passes (0 To 30). For V=0.75 the quotients 0, 1, 3 give 0/1, then 1/1, then 3/4. At that
    ' point the remainder is 0, so the result is "3/4".
    For i = 0 To MaxIterate   '分数循环迭代
      '迭代步骤
      a = Math.Floor(r)
      r = r - a   '去掉整数部分
      Iterate = upIter * a + downIter   '计算分子迭代值
      Denom = upDenom * a + downDenom   '计算分母迭代值
      ' The older convergent must be shifted down before upIter and upDenom are overwritten, or
      ' the recurrence loses the value it needs next.
      downIter = upIter
      downDenom = upDenom
      upIter = Iterate
      upDenom = Denom  '赋新的迭代值
      ' Both exits come before r = 1 / r, so a zero remainder is never divided. For V=0.333 the
      ' second pass gives 1/3, and |0.333 − 1/3| ≈ 0.00033 is below the default 0.001, so it stops
      ' there.
      If r < min Then Exit For   '小数部分小到一定程度，结束迭代
      If Math.Abs(V - Iterate / Denom) < Precision Then Exit For  '达到足够的近似度时即结束
      r = 1 / r
    Next
    Return Iterate & "/" & Denom '分子迭代值为分子，分母迭代值为分母
  End Function
#End Region

#Region "根据身份证获取出生年月日等信息"
  ''' <summary>
  ''' 根据身份证获取出生年月日
  ''' </summary>
  ''' <param name="strNo">身份证号码</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ReadBirthDay(ByVal strNo As String) As DateTime
    Dim myDT As DateTime
    ' Mid is 1-based. A 15-digit number gives a two-digit year, month and day from characters
    ' 7-12, and an 18-digit one gives a four-digit year from characters 7-14. Any other length, or
    ' digits that are not a date, leave myDT at DateTime.MinValue.
    If Len(strNo) = 15 Then '15位身份证号码
      If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
        myDT = DateTime.Parse(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2))
      End If
    ElseIf Len(strNo) = 18 Then '18位身份证号码
      If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) Then
        myDT = DateTime.Parse(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2))
      End If
    End If
    ' A two-digit year may be resolved into the future by the parser, so any date after today is
    ' moved back 100 years. MinValue is never affected.
    If myDT > DateTime.Today Then
      myDT = myDT.AddYears(-100)
    End If
    Return myDT
  End Function
#End Region

#Region "根据身份证确定性别"
  ''' <summary>
  ''' 根据身份证确定性别
  ''' </summary>
  ''' <param name="strNo">身份证号码</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ReadSex(ByVal strNo As String) As String
    ' Odd gives 男 and even gives 女. The check uses the last digit for 15-digit numbers and the
    ' 17th for 18-digit ones. The date part must still be valid, otherwise "" is returned, as it
    ' is for any other length.
    If Len(strNo) = 15 Then '15位身份证号码
      If IsDate(Mid(strNo, 7, 2) & "-" & Mid(strNo, 9, 2) & "-" & Mid(strNo, 11, 2)) Then
        Return IIf((Integer.Parse(Right(strNo, 1)) Mod 2) = 0, "女", "男").ToString
      End If
    ElseIf Len(strNo) = 18 Then '18位身份证号码
      If IsDate(Mid(strNo, 7, 4) & "-" & Mid(strNo, 11, 2) & "-" & Mid(strNo, 13, 2)) AndAlso IsNumeric(Mid(strNo, 17, 1)) Then
        Return IIf((Integer.Parse(Mid(strNo, 17, 1)) Mod 2) = 0, "女", "男").ToString
      End If
    End If
    Return ""
  End Function
#End Region

#Region "验证18位身份证号码"
  ''' <summary>
  ''' 18位身份证号码验证规则
  ''' </summary>
  ''' <param name="Pin"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ValidPIN(ByVal Pin As String) As Boolean
    ' Accepts only when the length is 18, the first 17 characters are numeric and the 18th matches
    ' the computed check character.
    If (Pin.Length <> 18) Then Return False
    Dim Wi As Integer() = New Integer() {7, 9, 10, 5, 8, 4, 2, 1, 6, 3, 7, 9, 10, 5, 8, 4, 2}
    Dim Vi As String = "10X98765432"
    Dim i As Integer

    Dim Num As String
    Dim Sum As Integer
    ' Weighted sum of the first 17 digits using Wi. The first non-numeric character returns False
    ' at once.
    For i = 0 To 16
      Num = Pin.Chars(i)
      If Not IsNumeric(Num) Then Return False
      Sum = Sum + CInt(Num) * Wi(i)
    Next

    '获取模 
    Dim Remainder As Integer
    ' The remainder 0-10 indexes Vi: remainder 0 expects '1', 2 expects 'X' and 10 expects '2'.
    Remainder = Sum Mod 11
    Return Vi.Chars(Remainder) = Pin.Chars(17)
  End Function
#End Region
#End Region

#Region "大小写数字转换"
#Region "日期转换成中文日期格式"
  Public Function CUDate(ByVal dt As DateTime) As String
    ' The 11-character table is indexed by digit, and index 10 holds the "ten" character that
    ' CDateVal uses for months 10-12 and days of 10 or more.
    Return CDateVal(dt, "零壹贰叁肆伍陆柒捌玖拾")
  End Function

  Public Function CLDate(ByVal dt As DateTime) As String
    Return CDateVal(dt, "○一二三四五六七八九十")
  End Function

  ''' <summary>
  ''' 将日期转换成大写中文表示的日期
  ''' </summary>
  ''' <param name="dt">日期</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function CCDate(ByVal dt As DateTime)
    ' Unlike CDateVal, months and days below 10 get a leading 零, and tens are written with 壹. For
    ' example, 2024-03-15 gives 贰零贰肆年零叁月壹拾伍日. With no declared return type, the result is returned
    ' as Object.
    Dim y, m, d As Integer
    y = dt.Year
    m = dt.Month
    d = dt.Day
    Dim strY, strM, strD As String
    Dim Numbers = "零壹贰叁肆伍陆柒捌玖拾"
    Dim str As String = y.ToString
    strY = ""
    strM = ""
    strD = ""
    For i = 0 To str.Length - 1
      ' Year digits are translated one by one with no place units, so 2024 becomes 贰零贰肆.
      strY += Numbers(Integer.Parse(str(i)))
    Next
    '处理月
    If m < 10 Then
      strM = "零" & Numbers(m)
    ElseIf m = 10 Then
      strM = "壹拾"
    Else
      strM = "壹拾" & Numbers(m Mod 10)
    End If

    '处理日
    If d < 10 Then
      strD = "零" & Numbers(d)
    ElseIf d < 10 Then
      strD = "零" & Numbers(10)
    Else
      ' Mid is 1-based, hence the +1. d=25 takes the 3rd character 贰, then 拾, then the 6th
      ' character 伍. d=30 gives 叁拾 with no ones digit.
      strD = Mid(Numbers, d \ 10 + 1, 1) & "拾"
      If d Mod 10 > 0 Then
        strD += Mid(Numbers, d Mod 10 + 1, 1)
      End If
    End If


    Return strY & "年" & strM & "月" & strD & "日"
  End Function
  ''' <summary>
  ''' Shared by CUDate and CLDate, which differ only in the digit table, and Numbers(10) must be the
  ''' "ten" character. Days 10-19 drop the leading one, so CLDate turns 2024-11-25 into 二○二四年十一月二十五日
  ''' and day 12 into 十二.
  ''' </summary>
  Private Function CDateVal(ByVal dt As DateTime, ByVal Numbers As String) As String
    Dim y, m, d As Integer
    y = dt.Year
    m = dt.Month
    d = dt.Day
    Dim strY, strM, strD As String
    Dim str As String = y.ToString
    strY = ""
    strM = ""
    strD = ""
    For i = 0 To str.Length - 1
      strY += Numbers(Integer.Parse(str(i)))
    Next
    '处理月
    If m < 10 Then
      strM = Numbers(m)
    ElseIf m = 10 Then
      strM = Numbers(10)
    Else
      strM = Numbers(10) & Numbers(m Mod 10)
    End If

    '处理日
    If d < 10 Then
      strD = Numbers(d)
    Else
      If d \ 10 = 1 Then
        strD = Numbers(10)
      Else
        strD = Numbers(d \ 10) & Numbers(10)
      End If
      If d Mod 10 > 0 Then
        strD += Numbers(d Mod 10)
      End If
    End If


    Return strY & "年" & strM & "月" & strD & "日"
  End Function
#End Region

#Region "数字转汉字"
  ''' <summary>
  ''' 获取指定数值的指定位数的小写汉字数字，用于货币的小写,例如获取1000，0 返回¥,1 返回0
  ''' </summary>
  ''' <param name="Str">数值</param>
  ''' <param name="Position">指定位数，为自然数时指定位数，0表示个位，1表示十位,为负数时表示小数位，-1表示小数点后第一位，</param>
  ''' <param name="Symbol">大于指定位数时的符号</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetDigit(ByVal Str As String, ByVal Position As Integer, Optional ByVal Symbol As Char = "￥"c) As Char
    ' Nothing for a Char return is the null character, which is also what positions beyond the
    ' integer part plus one return.
    If Str = "" Then Return Nothing
    Dim pt() As Char = {"."c}
    Dim SplitVal() As String = Nothing
    SplitVal = Str.Split(pt)
    ' Integer positions count from the right after reversing. For "1000", positions 0-3 give
    ' '0','0','0','1', position 4 gives Symbol, and 5 or more give Nothing. Input such as ".5" has
    ' an empty integer part, so non-negative positions fall through to Nothing.
    If SplitVal(0).Length > 0 And Position >= 0 Then  '不是小数且位置大于等于0
      '将整数部分倒置
      SplitVal(0) = StrReverse(SplitVal(0))
      If SplitVal(0).Length > Position Then
        Return SplitVal(0)(Position)
      ElseIf SplitVal(0).Length = Position Then
        Return Symbol
      Else
        Return Nothing
      End If
    ElseIf SplitVal.Length > 1 And Position < 0 Then  '是小数且位置小于0
      If SplitVal(1).Length >= Math.Abs(Position) Then
        Return SplitVal(1)(Math.Abs(Position) - 1)
      Else
        Return "0"c
      End If
    ElseIf Position < 0 Then  '是整数,小数位都用0补全
      Return "0"c
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' 将指定的数值转换为大写中文，例如：3 转换为 零叁
  ''' </summary>
  ''' <param name="ValStr">整数值，例：“23”</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function CCNumber(ByVal ValStr As String) As String
    Dim result As String
    ' Non-numeric input is returned unchanged. Values 1-9 get a leading 零, so "3" gives 零叁 while
    ' "23" gives 贰拾叁.
    If IsNumeric(ValStr) Then
      Dim Num As Long = CLng(ValStr)
      result = CUNumber(ValStr)
      If Num > 0 And Num < 10 Then
        result = "零" & result
      End If
    Else
      result = ValStr
    End If
    Return result
  End Function

  ''' <summary>
  ''' 将指定数值字符串转换为人民币大写格式
  ''' 例如 12.3表示 壹拾贰元叁角整，100.3 表示壹佰元叁角整，按通常的人民币大写习惯 省略零|第一个零,添加元，将小于指定单位位置的小数转换为角分，例如1.5 转换为壹元伍角
  ''' </summary>
  ''' <param name="str">大于零的数值</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function CUMoney(ByVal str As String) As String
    If str Is Nothing Then Return Nothing
    Dim pt() As Char = {"."c}
    Dim SplitVal() As String = Nothing
    Dim retVal As String
    SplitVal = str.Split(pt)
    ' A missing or zero-valued fraction such as "12.00" ends in 元整. Otherwise "12.3" gives
    ' 壹拾贰元叁角整, and "0.5" gives 零元伍角整 because CUNumber("0") is 零.
    If SplitVal.Length = 1 OrElse Val(SplitVal(1)) = 0 Then
      Return CUNumber(SplitVal(0)) & "元整"
    Else
      retVal = CUNumber(SplitVal(0))
      retVal += "元"
      retVal += ConvertXiaoShu(SplitVal(1))
      Return retVal
    End If
  End Function

  ''' <summary>
  ''' 将字符串转化为正的大写数值，且去掉小数点
  ''' </summary>
  ''' <param name="ValStr">要转化的正的数值</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function CUNumber(ByVal ValStr As String) As String
    Dim Xiao As String = ""
    Dim strnum As Long '临时存放val整数部分数据
    Dim su, c4 As String '临时存放val 4位数进行分析
    Dim strvalue, f4v, d4v As String '返回值 ， 值左边4位的中文 ， 值右边4位
    Dim th As String = "万亿兆"
    ' A trailing '.' is dropped, so "12." counts as an integer. Non-numeric text gives "", and any
    ' zero value gives 零 before grouping.
    ValStr = ValStr.TrimEnd(".")
    '判断是有效的数值
    If Not IsNumeric(ValStr) Then Return ""
    If Val(ValStr) = 0 Then Return "零"
    strvalue = ""
    f4v = ""
    d4v = ""
    ' Xiao keeps the digits after the point as text so their leading zeros survive.
    strnum = Math.Floor(Val(ValStr))
    If ValStr.IndexOf(".") >= 0 Then Xiao = ValStr.Substring(ValStr.IndexOf("."c) + 1)
    '整数部分要排除
    '1. 零的号码
    '2. 小于 1的情况
    If strnum > 0 Then
      If strnum = 0 Then Return "零"
      ValStr = strnum.ToString
      '正常转化
      For j = 1 To 4
        su = Right(ValStr, 4) '取右边的四位
        strnum = Long.Parse(su) '将四位数的子串 转化为长整数
        su = strnum.ToString '转化为string 否则 加法为数字加法
        If j = 1 Then
          f4v = ConvertThousand(su) & ""
        Else
          d4v = ""
          If strnum > 0 Then
            d4v = ConvertThousand(su) & th(j - 2)
          End If
          If f4v > "" Then
            '四位 带零的情况 前面一定要加零
            If strnum = 0 OrElse c4.Length < 4 Then
              f4v = d4v & "零" & f4v
            ElseIf Not su.EndsWith("0") Then
              f4v = d4v & f4v
            Else
              f4v = d4v & "零" & f4v
            End If
          Else
            f4v = d4v
          End If
        End If
        c4 = su
        If ValStr.Length <= 4 Then
          Exit For
        Else
          ValStr = ValStr.Substring(0, ValStr.Length - 4)
        End If

      Next
      ' Joining zeros can pile up across empty groups. Two passes reduce any run of up to four 零
      ' to one.
      f4v = f4v.Replace("零零", "零")
      f4v = f4v.Replace("零零", "零")
    End If

    '转化小数 
    If Xiao > "" Then
      If f4v = "" Then
        f4v = "零点"
      Else
        f4v += "点"
      End If
      '小数位有零，例如1.02元
      Dim zerocount As Integer = Xiao.Length - Xiao.TrimStart("0"c).Length
      If zerocount > 0 Then f4v += "".PadLeft(zerocount, "零"c)
      f4v += CUNUM(Xiao)

    End If
    Return f4v
  End Function

  Public Function CUDigit(ByVal x As Char) As String
    ' Non-numeric characters return Nothing, and each digit maps to its capital numeral.
    If Not IsNumeric(x) Then Return Nothing
    Dim returnVal As String = ""
    Select Case x
      Case "1"c
        returnVal = "壹"
      Case "2"c
        returnVal = "贰"
      Case "3"c
        returnVal = "叁"
      Case "4"c
        returnVal = "肆"
      Case "5"c
        returnVal = "伍"
      Case "6"c
        returnVal = "陆"
      Case "7"c
        returnVal = "柒"
      Case "8"c
        returnVal = "捌"
      Case "9"c
        returnVal = "玖"
      Case "0"c
        returnVal = "零"
    End Select
    Return returnVal
  End Function

  '转换一万以内的数值
  Private Function ConvertThousand(ByVal StrVal As String) As String
    ' After reversing, index i is the place value: ones, tens, hundreds, thousands. A zero in tens
    ' or hundreds adds 零 only when a lower non-zero part exists, and the Replace on every pass
    ' stops runs. "1005" builds 伍, then 零伍, then 壹仟零伍. "1200" gives 壹仟贰佰. CUNumber passes at most
    ' four digits without leading zeros, so the thousands digit is never 0.
    StrVal = StrReverse(StrVal)
    Dim Count As Integer = StrVal.Length
    Dim cc As Char
    Dim returnVal As String = ""
    For i As Integer = 0 To Count - 1
      cc = StrVal(i)
      Select Case i
        Case 0
          If Val(cc) > 0 Then
            returnVal = CUDigit(StrVal(i))
          End If
        Case 1
          If Val(cc) > 0 Then
            returnVal = CUDigit(StrVal(i)) & "拾" & returnVal
          ElseIf returnVal > "" Then
            returnVal = "零" & returnVal
          End If
        Case 2
          If Val(cc) > 0 Then
            returnVal = CUDigit(StrVal(i)) & "佰" & returnVal
          ElseIf returnVal > "" Then
            returnVal = "零" & returnVal
          End If
        Case 3
          returnVal = CUDigit(StrVal(i)) & "仟" & returnVal
      End Select
      returnVal = returnVal.Replace("零零", "零")
    Next
    Return returnVal
  End Function

  ''' <summary>
  ''' Only the first two fraction digits are used. One digit ends in 角整. With two digits, a zero fen
  ''' is dropped and a zero jiao becomes a bare 零: "50" gives 伍角, "05" gives 零伍分 and "35" gives
  ''' 叁角伍分.
  ''' </summary>
  Private Function ConvertXiaoShu(ByVal str As String) As String
    Dim rtnVal As String = ""
    If str.Length = 1 Then
      rtnVal = CUDigit(str(0)) & "角整"
      Return rtnVal
    End If
    rtnVal = CUDigit(str(0)) & "角"
    rtnVal &= CUDigit(str(1)) & "分"
    rtnVal = rtnVal.Replace("零分", "")
    rtnVal = rtnVal.Replace("零角", "零")
    Return rtnVal
  End Function
#End Region

#Region "数字转英文"
#Region "将数字转换成美式英文"
  ''' <summary>
  ''' 将整数数值转换为美式英文,最多转换16位数
  ''' </summary>
  ''' <param name="MyNumber">整数数值</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function EUNumber(ByVal MyNumber As String) As String
    Dim n As Integer
    Dim DoTHOU As String = ""
    Dim Words As String = ""
    Dim Temp() As String = New String(9) {} ' 申请 10 个空间.
    Dim i As Integer
    Temp(2) = " Thousand "
    Temp(3) = " Million "
    Temp(4) = " Billion "
    Temp(5) = " Trillion "
    Temp(6) = " Quadrillion "
    ' The length check counts raw characters, including spaces and a sign, before trimming.
    ' Round-tripping through Int64 removes leading zeros, so "007" is converted as 7. Unparsable
    ' text returns "".
    If MyNumber.Length > 16 Then
      MessageBox.Show("EUNumber不能转换超过16个有效数字的整数！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Return ""
    End If
    Dim tmpStr As String = MyNumber.Trim
    Dim tmpV As Int64 = 0
    If Int64.TryParse(tmpStr, tmpV) Then
      MyNumber = Int64.Parse(MyNumber.Trim).ToString
    Else
      Return ""
    End If
    n = 1
    While MyNumber <> ""
      ' Takes three digits at a time from the right, with n choosing the scale word. Temp(1) is
      ' Nothing, so the lowest group gets no suffix, and all-zero groups are skipped. 1234567
      ' gives "One Million Two Hundred And Thirty Four Thousand Five Hundred And Sixty Seven".
      DoTHOU = ConvertHundreds(Right(MyNumber, 3))
      If DoTHOU <> "" Then
        DoTHOU += Temp(n)
        Words = DoTHOU + Words
      End If
      If Len(MyNumber) > 3 Then
        MyNumber = Left(MyNumber, Len(MyNumber) - 3)
      Else
        MyNumber = ""
      End If
      n = n + 1
    End While
    Return Words
  End Function
#End Region

#Region "将数字转换为英式英文"
  ''' <summary>
  ''' 将整数或者小数数值转换为美式英文,最多转换16位数
  ''' </summary>
  ''' <param name="MyNumber">整数数值</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function EUMoney(ByVal MyNumber As String) As String
    Dim Dollars, temp As String
    Dim Cents As String = ""
    Dim DecimalPlace As Integer
    ' Convert MyNumber to a string, trimming extra spaces.
    MyNumber = Trim(MyNumber)
    ' Find decimal place.
    DecimalPlace = InStr(MyNumber, ".")
    ' If we find decimal place...
    If DecimalPlace > 0 Then
      ' Convert cents
      temp = Left(Mid(MyNumber, DecimalPlace + 1) & "00", 2)
      ' The fraction is padded with "00" and cut to two digits, so ".5" is 50 cents and ".567" is
      ' 56. Extra digits are dropped, not rounded.
      Cents = ConvertTens(temp)
      ' Strip off cents from remainder to convert.
      MyNumber = Trim(Left(MyNumber, DecimalPlace - 1))
    End If
    ' Convert dollars
    Dollars = EUNumber(MyNumber)
    ' Only 1 makes EUNumber return exactly "One", which takes the singular. ConvertTens("01") also
    ' returns "One", so 1.01 gives "One Dollar And One Cent". An empty result stays empty.
    Select Case Dollars
      Case ""
        Dollars = ""
      Case "One"
        Dollars = "One Dollar"
      Case Else
        Dollars = Dollars & " Dollars"
    End Select
    Select Case Cents
      Case ""
        Cents = ""
      Case "One"
        Cents = "One Cent"
      Case Else
        Cents = Cents & " Cents"
    End Select
    ' Assemble return value.
    If Dollars > "" And Cents > "" Then
      EUMoney = Dollars & " And " & Cents
    Else
      EUMoney = Dollars & Cents
    End If
  End Function
#End Region

  Private Function ConvertHundreds(ByVal MyNumber As String) As String
    Dim Result As String = ""
    ' Exit if there is nothing to convert.
    If Val(MyNumber) = 0 Then Return ""
    ' Append leading zeros to number.
    MyNumber = Right("000" & MyNumber, 3)
    ' Do we have a hundreds place digit to convert?
    If Left(MyNumber, 1) <> "0" Then
      ' Input is padded to three digits. "And " follows the hundreds word only when the last two
      ' digits are not 00. "105" gives "One Hundred And Five", "250" gives "Two Hundred And
      ' Fifty", and "0" gives "".
      Result = ConvertDigit(Left(MyNumber, 1)) & " Hundred "
      If Mid(MyNumber, 2) <> "00" Then
        ' More than 100?
        Result &= "And "
      End If
    End If
    ' Do we have a tens place digit to convert?
    If Mid(MyNumber, 2, 1) <> "0" Then
      Result &= ConvertTens(Mid(MyNumber, 2))
    Else
      ' If not, then convert the ones place digit.
      Result &= ConvertDigit(Mid(MyNumber, 3))
    End If
    Return Trim(Result)
  End Function

  Private Function ConvertTens(ByVal MyTens As String) As String
    Dim Result As String
    ' Is value between 10 and 19?
    Result = ""
    ' A leading 1 means 10-19, written as one word. Otherwise a tens word with a trailing space is
    ' followed by the ones digit, so "07" gives "Seven" and "40" gives "Forty ", which callers
    ' trim.
    If Val(Left(MyTens, 1)) = 1 Then
      Select Case Val(MyTens)
        Case 10 : Result = "Ten"
        Case 11 : Result = "Eleven"
        Case 12 : Result = "Twelve"
        Case 13 : Result = "Thirteen"
        Case 14 : Result = "Fourteen"
        Case 15 : Result = "Fifteen"
        Case 16 : Result = "Sixteen"
        Case 17 : Result = "Seventeen"
        Case 18 : Result = "Eighteen"
        Case 19 : Result = "Nineteen"
      End Select
    Else
      ' ... otherwise it's between 20 and 99.
      Select Case Val(Left(MyTens, 1))
        Case 2 : Result = "Twenty "
        Case 3 : Result = "Thirty "
        Case 4 : Result = "Forty "
        Case 5 : Result = "Fifty "
        Case 6 : Result = "Sixty "
        Case 7 : Result = "Seventy "
        Case 8 : Result = "Eighty "
        Case 9 : Result = "Ninety "
      End Select
      ' Convert ones place digit.
      Result &= ConvertDigit(Right(MyTens, 1))
    End If
    Return Result
  End Function

  Private Function ConvertDigit(ByVal MyDigit As String) As String
    ' Zero or any text whose Val is not 1-9 maps to "", which is how zero digits vanish from the
    ' words.
    Select Case Val(MyDigit)
      Case 1 : Return "One"
      Case 2 : Return "Two"
      Case 3 : Return "Three"
      Case 4 : Return "Four"
      Case 5 : Return "Five"
      Case 6 : Return "Six"
      Case 7 : Return "Seven"
      Case 8 : Return "Eight"
      Case 9 : Return "Nine"
      Case Else : Return ""
    End Select
  End Function
#End Region

#Region "字符串转换"

  Public Function StrToWide(ByVal Val As String) As String
    Return StrConv(Val, VbStrConv.Wide)
  End Function

  Public Function StrToNarrow(ByVal Val As String) As String
    Return StrConv(Val, VbStrConv.Narrow)
  End Function

  Public Function StrToSimplified(ByVal Val As String) As String
    Return StrConv(Val, VbStrConv.SimplifiedChinese)
  End Function

  Public Function StrToTraditional(ByVal Val As String) As String
    Return StrConv(Val, VbStrConv.TraditionalChinese)
  End Function

  Public Function StrToTitleCase(ByVal val As String) As String
    ' Uses the calling thread's current culture. ToTitleCase leaves words that are entirely
    ' uppercase unchanged.
    Dim textinfo As System.Globalization.TextInfo = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo
    Return textinfo.ToTitleCase(val)
  End Function

#End Region

#Region "不同进制数字的转换"

  Public Function DecToBin(ByVal Dec As Long) As String
    Dim result As String = ""
    ' Zero and negatives are passed to Convert.ToString, which gives "0" or the 64-bit
    ' two's-complement pattern. Positive values are built by repeated division, so 6 gives 110.
    If Dec <= 0 Then Return Convert.ToString(Dec, 2)
    While Dec > 0
      result = Dec Mod 2 & result
      Dec = Dec \ 2
    End While
    Return result
  End Function

  Public Function DecToHex(ByVal Dec As Long) As String
    Return Hex(Dec)
  End Function

  Public Function DecToOct(ByVal Dec As Long) As String
    Return Oct(Dec)
  End Function

  Public Function HexToDec(ByVal Val As String) As Long
    Return Convert.ToInt64(Val, 16)
  End Function

  Public Function OctToDec(ByVal Val As String) As Long
    Return Convert.ToInt64(Val, 8)
  End Function

  Public Function BinToDec(ByVal Val As String) As Long
    Return Convert.ToInt64(Val, 2)
  End Function


#End Region

#Region "将指定数值转换为大小写中文（中文简码）"
  ''' <summary>
  ''' Writes each decimal digit as a capital numeral with no place units, so 105 gives 壹零伍. CUNumber
  ''' uses this for fraction digits.
  ''' </summary>
  Public Function CUNUM(ByVal val As Long) As String
    Dim num As String = val.ToString
    Dim result As String = ""
    Dim Numbers As String = "零壹贰叁肆伍陆柒捌玖拾"
    Dim c As Char
    Dim x As Integer
    For Each c In num
      x = Integer.Parse(c)
      result &= Numbers(x)
    Next
    Return result
  End Function

  Public Function CLNUM(ByVal val As Integer) As String
    Dim num As String = val.ToString
    Dim result As String = ""
    Dim Numbers As String = "零一二三四五六七八九十"
    Dim c As Char
    Dim x As Integer
    For Each c In num
      x = Integer.Parse(c)
      result &= Numbers(x)
    Next
    Return result
  End Function
#End Region

#End Region

#Region "获取两个时间相差的年月日"
  ''' <summary>
  ''' 根据两个时间获取相差的年月日
  ''' </summary>
  ''' <param name="dt1">时间1</param>
  ''' <param name="dt2">时间2</param>
  ''' <param name="y">相差的年</param>
  ''' <param name="m">相差的月(相差的月数)</param>
  ''' <param name="d">相差的天(相差的天数)</param>
  ''' <remarks></remarks>
  Public Sub DateYMD(ByVal dt1 As DateTime, ByVal dt2 As DateTime, ByRef y As Integer, ByRef m As Integer, ByRef d As Integer)
    ' Argument order does not matter. The dates are swapped so dt1 is the earlier one, and y, m
    ' and d all come out non-negative.
    If dt1 > dt2 Then
      Dim temp As DateTime = dt1
      dt1 = dt2
      dt2 = temp
    End If
    y = dt2.Year - dt1.Year
    m = dt2.Month - dt1.Month
    ' If the anniversary after y years still lies beyond dt2, one year is borrowed as 12 months.
    ' The next test drops a month when the day of the month has not yet been reached.
    If dt1.AddMonths(y * 12) > dt2 Then
      y -= 1
      m += 12
    End If
    If dt1.AddMonths(y * 12 + m) > dt2 Then
      m -= 1
    End If
    Dim dtm As DateTime = dt1.AddMonths(y * 12 + m)
    ' d counts days from the last whole-month anniversary, and AddMonths clamps to the end of the
    ' month. 2020-01-31 to 2020-03-01 gives 0 years, 1 month (reaching 2020-02-29) and 1 day.
    ' Fractional days are rounded on assignment to the Integer.
    d = (dt2 - dtm).TotalDays
  End Sub
#End Region

#Region "自动更新"
#Region "设置自动更新"
  Public Sub SetAutoUpdate()

  End Sub
#End Region

#Region "自动升级"
  Public Sub AutoUpgrade()

  End Sub
#End Region

#Region "上传升级文件"
  Public Sub UploadUpdateFile()

  End Sub
#End Region
  ''' <summary>
  ''' 传入版本控制信息进行升级
  ''' </summary>
  ''' <param name="Prom1">是否提示没有更新(默认提示)</param>
  ''' <param name="Prom2">是否提示更新信息(默认给予提示)，如果不给予提示，自动升级</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Update(Optional ByVal Prom1 As Boolean = False, Optional ByVal Prom2 As Boolean = True) As Boolean
    ' Exit Function leaves the default False. An empty UpdatePath also returns False.
    If OO_00oOO.PublishDate = Nothing Then Exit Function
    If OO_00oOO.UpdatePath.Length = 0 Then
      Return False
    Else
      Try
        '从更新服务器上下载版本信息文件(update.txt)到资料目录
        If OO_00oOO.RemoteUpdate Then '远程更新
          ' update.txt is downloaded when RemoteUpdate is set and copied otherwise, and in both
          ' cases it is read from the project folder.
          ShareLibriay.Network.DownloadFile(OO_00oOO.UpdatePath.Trim("\"c) & "\update.txt", OO_00oOO.ProjectPath.Trim("\"c) & "\update.txt", "", "", False, 2000, True)
        Else '本地更新
          OO_00oOO.FileSys.CopyFile(OO_00oOO.UpdatePath.Trim("\"c) & "\update.txt", OO_00oOO.ProjectPath.Trim("\"c) & "\update.txt", True)
        End If
        '读取更新服务器上的版本信息
        Dim info As String = OO_00oOO.FileSys.ReadAllText(OO_00oOO.ProjectPath.Trim("\"c) & "\update.txt")
        ' update.txt needs at least two '|'-separated fields convertible to Date: the publish
        ' date, then the date of the full package. A missing or unparsable field throws, and the
        ' Catch returns False.
        Dim publishDate As Date = info.Split("|"c)(0) '发布时间
        Dim updateDate As Date = info.Split("|"c)(1) '版本时间
        Dim fileVersion As Date
        ' Without Bin\Version.txt the local version equals updateDate, so a first check picks
        ' update1 unless Shift forces update2.
        If OO_00oOO.FileSys.FileExists(OO_00oOO.ProjectPath.Trim("\"c) & "\Bin\Version.txt") Then
          fileVersion = OO_00oOO.FileSys.ReadAllText(OO_00oOO.ProjectPath.Trim("\"c) & "\Bin\Version.txt")  '文件版本
        Else
          fileVersion = updateDate  '初次对比
        End If
        '删除下载的更新信息文件,以后在需要更新的时候再下载,这样可以提高效率
        OO_00oOO.FileSys.DeleteFile(OO_00oOO.ProjectPath.Trim("\"c) & "\update.txt")

        Dim Debug As Boolean = False '是否忽略版本号强制更新
        ' Only a ModifierKey equal to Keys.Shift forces an update, which ignores both date tests
        ' and always takes the update2 path.
        If OO_00oOO.ModifierKey = Keys.Shift Then
          Debug = True
        End If

        ' When the published date is not newer and nothing is forced, the method shows the "no new
        ' version" message if Prom1 is set, then returns True.
        If publishDate > OO_00oOO.PublishDate Or Debug = True Then '如发布日期大于程序设置中的发布日期
          Dim DoUpdate As Boolean = False '开始升级
          ' With Prom2 False the update runs without asking. Answering No returns False.
          If Prom2 Then
            Dim Result As DialogResult = MessageBox.Show("检测到最新的版本为:" & publishDate & ",是否现在升级?" & ControlChars.Lf & "下载后如安全软件提示(ExtractFiles)解压缩文件,请允许运行,否则升级会失败!", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If Result = DialogResult.Yes Then
              DoUpdate = True
            Else
              DoUpdate = False
            End If
          Else
            DoUpdate = True
          End If

          If DoUpdate Then
            Dim FileName As String = Rand.NextString(8) '随机生成下载文件名
            Dim DownLoadPath As String = ""
            ' update2.zip is saved into and extracted to ApplicationPath. update1.zip uses
            ' ProjectPath for both. Apart from that, the two branches run identical extractor
            ' steps.
            If updateDate > fileVersion Or Debug = True Then 'update2，包含data资料文件夹
              DownLoadPath = OO_00oOO.ApplicationPath.Trim("\"c) & "\" & FileName & ".zip"
              If Not UpdateDownloadFile(DownLoadPath, "update2.zip") Then
                Return False
              End If
              If OO_00oOO.FileSys.FileExists(DownLoadPath) Then
                '复制解压缩软件到程序目录
                If OO_00oOO.FileSys.FileExists(OO_00oOO.ProjectPath.Trim("\"c) & "\ExtractFiles.exe") Then
                  ' The copy runs only if ExtractFiles.exe exists in ProjectPath. The process is
                  ' always started from ApplicationPath, so the extractor must already be there
                  ' when the copy is skipped.
                  OO_00oOO.FileSys.CopyFile(OO_00oOO.ProjectPath.Trim("\"c) & "\ExtractFiles.exe", OO_00oOO.ApplicationPath.Trim("\"c) & "\ExtractFiles.exe", True)
                End If
                '开始解压文件
                Dim ProcessA As Process = Process.GetCurrentProcess()
                Dim processB As New Process()
                processB.StartInfo.UseShellExecute = False
                processB.StartInfo.FileName = OO_00oOO.ApplicationPath.Trim("\"c) & "\ExtractFiles.exe"

                Dim AppName As String = OO_00oOO.ApplicationPath.Trim("\"c) & "\" & ProcessA.ProcessName & ".exe"
                ' Four space-separated arguments are passed: archive path, target folder, this
                ' exe's path and 3000. Spaces in paths become '+' so each path stays one argument.
                processB.StartInfo.Arguments = DownLoadPath.Replace(" ", "+") & " " & OO_00oOO.ApplicationPath.Replace(" ", "+") & " " & AppName.Replace(" ", "+") & " 3000"
                processB.StartInfo.CreateNoWindow = True
                processB.Start()
                ' The running process is killed right after the extractor starts, so the rest of
                ' the update is left to ExtractFiles.exe.
                Process.GetCurrentProcess.Kill()
                Return True
              Else
                Return False
              End If
            Else 'update1，不包含data资料文件夹，直接用，比如只更新了模块程序
              DownLoadPath = OO_00oOO.ProjectPath.Trim("\"c) & "\" & FileName & ".zip"
              If Not UpdateDownloadFile(DownLoadPath, "update1.zip") Then
                Return False
              End If
              If OO_00oOO.FileSys.FileExists(DownLoadPath) Then
                '复制解压缩软件到程序目录
                If OO_00oOO.FileSys.FileExists(OO_00oOO.ProjectPath.Trim("\"c) & "\ExtractFiles.exe") Then
                  OO_00oOO.FileSys.CopyFile(OO_00oOO.ProjectPath.Trim("\"c) & "\ExtractFiles.exe", OO_00oOO.ApplicationPath.Trim("\"c) & "\ExtractFiles.exe", True)
                End If
                '开始解压文件
                Dim ProcessA As Process = Process.GetCurrentProcess()
                Dim processB As New Process()
                processB.StartInfo.UseShellExecute = False
                processB.StartInfo.FileName = OO_00oOO.ApplicationPath.Trim("\"c) & "\ExtractFiles.exe"

                Dim AppName As String = OO_00oOO.ApplicationPath.Trim("\"c) & "\" & ProcessA.ProcessName & ".exe"
                processB.StartInfo.Arguments = DownLoadPath.Replace(" ", "+") & " " & OO_00oOO.ProjectPath.Replace(" ", "+") & " " & AppName.Replace(" ", "+") & " 3000"
                processB.StartInfo.CreateNoWindow = True
                processB.Start()
                Process.GetCurrentProcess.Kill()
                Return True
              Else
                Return False
              End If
            End If
          Else
            Return False
          End If
        Else
          If Prom1 Then MessageBox.Show("没有新的版本需要升级!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Reached only when no newer version was found, because every update path returns earlier.
        Return True '正常返回
      Catch ex As Exception
        ' Any failure in download, copy, date parsing or process start returns False without a
        ' message.
        Return False
      End Try
    End If
  End Function

  ''' <summary>
  ''' 从Web更新服务器或者局域网路径下载文件
  ''' </summary>
  ''' <param name="strDownLoadPath">存放下载文件的路径</param>
  ''' <param name="strFileName">更新服务器上的文件</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function UpdateDownloadFile(ByVal strDownLoadPath As String, ByVal strFileName As String) As Boolean
    '从网络上下载
    If OO_00oOO.RemoteUpdate Then
      ' Declared outside the Try so the Catch can close a connection that was opened before the
      ' failure.
      Dim FTP As FTPClient = Nothing
      Try
        If OO_00oOO.UpdatePath.Contains("ftp:") Then
          Dim str_UserName As String = ""
          Dim str_Password As String = ""
          Dim str_Host As String = ""
          Dim str_Path As String = ""
          Dim str As String = OO_00oOO.UpdatePath '格式: ftp://用户名:密码@主机:端口/路径
          str = str.Substring("ftp:\\".Length)
          str_UserName = str.Substring(0, str.IndexOf(":")) '用户名
          str = str.Substring(str_UserName.Length + 1)
          str_Password = str.Substring(0, str.IndexOf("@")) '密码
          str = str.Substring(str_Password.Length + 1)
          str_Host = str.Substring(0, str.IndexOf("/")) '主机:端口
          str = str.Substring(str_Host.Length) '路径
          str_Path = str
          FTP = New FTPClient
          FTP.Timeout = 20000
          FTP.Host = str_Host
          FTP.Account = str_UserName
          FTP.Password = str_Password
          FTP.Connect()
          ' The connection is closed on every exit: missing file, failed download, success, and
          ' the Catch.
          If FTP.FileExists(str_Path.Trim("/"c) & "/" & strFileName) Then
            If Not FTP.Download(str_Path.Trim("/"c) & "/" & strFileName, strDownLoadPath, True) Then '如果下载文件失败
              FTP.Close()
              Return False
            End If
          Else
            FTP.Close()
            Return False
          End If
          FTP.Close()
        Else
          ' Non-FTP remote paths are joined with a backslash, and the method returns True after
          ' this call unless it throws.
          ShareLibriay.Network.DownloadFile(OO_00oOO.UpdatePath.Trim("\"c) & "\" & strFileName, strDownLoadPath, "", "", True, 900000, True)
        End If
        Return True
      Catch ex As Exception
        If FTP IsNot Nothing Then FTP.Close()
        Return False
      End Try
    Else '从局域网中下载
      '只有指定路径时，才判断
      If OO_00oOO.FileSys.FileExists(OO_00oOO.UpdatePath.Trim("\"c) & "\" & strFileName) Then
        ' A local update is an overwriting file copy, and a missing source returns False.
        OO_00oOO.FileSys.CopyFile(OO_00oOO.UpdatePath.Trim("\"c) & "\" & strFileName, strDownLoadPath, True)
        Return True
      Else
        Return False
      End If
    End If
  End Function

#End Region
End Module
