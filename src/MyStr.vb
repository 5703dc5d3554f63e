''' <summary>
''' String helpers built on the 1-based VB InStr, Mid and Left. They remove or replace listed words,
''' pick tokens, and take text between an Open and a Close marker, counted from the start or from
''' the end. FindEnclose and FindEncloseRev find the 1-based positions of the Nth Open and its
''' Close, which the Get_ and Exclude functions then cut out. A failed search gives an empty string
''' or the unchanged text, not an error.
''' </summary>
Module MyStr

    'ページのスクリプト文字列を壊す文字(シングルクォート・円記号・改行)を除きます
    Public Function CorrectSecurityCode(ByVal Txt As String) As String
        ' CR and LF are removed separately, so a CRLF pair disappears completely.
        Return Banishies(Txt, "'|\|" & vbCr & "|" & vbLf, "|")
    End Function

    '区切りリストの各語を取り除きます
    Public Function Banishies(ByVal Txt As String, ByVal Words As String, ByVal Sep As String) As String
        For Each Wrd As String In Split(Words, Sep)
            ' Empty words, such as those from a trailing separator, are skipped. Each Replace is a
            ' single pass, so removing "ab" from "aabb" leaves "ab".
            If Wrd <> "" Then Txt = Replace(Txt, Wrd, "")
        Next
        Return Txt
    End Function

    '区切りリストの各語を対になる語に置き換えます
    Public Function Replaces(ByVal Txt As String, ByVal Words As String, ByVal Reps As String, ByVal Sep As String) As String
        Dim Sw() As String = Split(Words, Sep)
        Dim Sr() As String = Split(Reps, Sep)
        ' Words and replacements pair by index, only up to the shorter list. Each replacement sees
        ' the earlier ones' output: "ab" with "a|b" to "b|c" becomes "bb" and then "cc".
        For i As Integer = 0 To Math.Min(UBound(Sw), UBound(Sr))
            If Sw(i) <> "" Then Txt = Replace(Txt, Sw(i), Sr(i))
        Next
        Return Txt
    End Function

    'Dlmで区切ったN番目(0から)の語。無ければ空文字列
    Public Function GeToken(ByVal Txt As String, ByVal Dlm As String, ByVal N As Integer) As String
        Dim Sp() As String = Split(Txt, Dlm)
        ' GeToken("a,b,c", ",", 1) is "b"; an N of 3 or below 0 gives "".
        If N < 0 OrElse UBound(Sp) < N Then Return ""
        Return Sp(N)
    End Function

    '語の出現回数
    Public Function Get_StrCnt(ByVal Txt As String, ByVal Wrd As String) As Integer
        If Txt = "" OrElse Wrd = "" Then Return 0
        ' Counts non-overlapping matches as pieces minus one, so "aa" occurs once in "aaa".
        Return UBound(Split(Txt, Wrd))
    End Function

    'Start以降で最初のOpenから次のCloseまでの間の文字列(Open="":Startから)
    Public Function MidToken(ByRef Start As Integer, ByVal Txt As String, ByVal Open As String, ByVal Close As String) As String
        Dim i As Integer = Start
        If Open <> "" Then
            i = InStr(Start, Txt, Open)
            If i = 0 Then Return ""
            i += Len(Open)
        End If
        ' With an empty Open, the text runs from Start; otherwise it runs from just past Open.
        Dim j As Integer = InStr(i, Txt, Close)
        ' Without a Close, the rest of the text is returned: "x<ab" with "<" and ">" gives "ab".
        If j = 0 Then Return Mid(Txt, i)
        Return Mid(Txt, i, j - i)
    End Function

    'Start以降のOpen～Closeの範囲をRepに置き換えます(FlgTag:Open・Close自体も置き換える)
    Public Function MidTokenReplace(ByRef Start As Integer, ByVal Txt As String, ByVal Rep As String, ByVal Open As String, ByVal Close As String, Optional ByVal FlgTag As Boolean = False) As String
        Dim i As Integer = InStr(Start, Txt, Open)
        If i = 0 Then Return Txt
        Dim j As Integer = InStr(i + Len(Open), Txt, Close)
        If j = 0 Then Return Txt
        If FlgTag Then
            j += Len(Close)
        Else
            i += Len(Open)
        End If
        ' For "x[ab]y" with Rep "Z", i=2 and j=5. Without FlgTag, i becomes 3, giving "x[" & "Z" &
        ' "]y". With FlgTag, j becomes 6, giving "xZy".
        Return Left(Txt, i - 1) & Rep & Mid(Txt, j)
    End Function

    'Start以降でN番目(0から)にOpen～Closeで囲まれた範囲の位置(i:Openの位置、j:Closeの位置)
    Private Function FindEnclose(ByVal Txt As String, ByVal Open As String, ByVal Close As String, ByVal N As Integer, ByVal Start As Integer, ByRef i As Integer, ByRef j As Integer) As Boolean
        ' j starts at Start minus Len(Close), so the first round searches from Start exactly. Each
        ' later round resumes just past the previous Close, and nesting is not tracked.
        j = Start - Len(Close)
        For k As Integer = 0 To N
            ' For "(a)(b)" with N=1, round 0 finds i=1 and j=3, and round 1 finds i=4 and j=6, so
            ' Get_StrEnclose returns "b".
            i = InStr(j + Len(Close), Txt, Open)
            If i = 0 Then Return False
            j = InStr(i + Len(Open), Txt, Close)
            If j = 0 Then Return False
        Next
        Return True
    End Function

    '末尾から数えてN番目(0から)の囲まれた範囲の位置
    Private Function FindEncloseRev(ByVal Txt As String, ByVal Open As String, ByVal Close As String, ByVal N As Integer, ByRef i As Integer, ByRef j As Integer) As Boolean
        i = Len(Txt) + 1
        For k As Integer = 0 To N
            ' i at 1 or below means there is no text left before the previous Open.
            If i <= 1 Then Return False
            j = InStrRev(Txt, Close, i - 1)
            If j = 0 Then Return False
            ' Each round takes the last Close before i, then the last Open before that Close. For
            ' "(a)(b)" with N=0, this gives j=6 and i=4.
            i = InStrRev(Txt, Open, j - 1)
            If i = 0 Then Return False
        Next
        Return True
    End Function

    'N番目(0から)にOpen～Closeで囲まれた文字列
    Public Function Get_StrEnclose(ByVal Txt As String, ByVal Open As String, ByVal Close As String, Optional ByVal N As Integer = 0, Optional ByVal Start As Integer = 1) As String
        Dim i, j As Integer
        If Not FindEnclose(Txt, Open, Close, N, Start, i, j) Then Return ""
        ' The length runs from the end of Open to the start of Close: i=4, j=6 and Open "(" give
        ' Mid(Txt, 5, 1).
        Return Mid(Txt, i + Len(Open), j - i - Len(Open))
    End Function

    Public Function Get_StrEncloseRev(ByVal Txt As String, ByVal Open As String, ByVal Close As String, Optional ByVal N As Integer = 0) As String
        Dim i, j As Integer
        If Not FindEncloseRev(Txt, Open, Close, N, i, j) Then Return ""
        Return Mid(Txt, i + Len(Open), j - i - Len(Open))
    End Function

    'N番目(0から、-1:全て)の囲まれた範囲を括弧ごと除きます
    Public Function StrExcludeEnclose(ByVal Txt As String, ByVal Open As String, ByVal Close As String, Optional ByVal N As Integer = 0, Optional ByVal Start As Integer = 1) As String
        Dim i, j As Integer
        ' With N=-1, each pass removes the first enclosed range from Start on until none is left,
        ' so "a(b)c(d)" becomes "ac". With N of 0 or more, one range is removed.
        Do While FindEnclose(Txt, Open, Close, Math.Max(N, 0), Start, i, j)
            Txt = Left(Txt, i - 1) & Mid(Txt, j + Len(Close))
            If 0 <= N Then Exit Do
        Loop
        Return Txt
    End Function

    Public Function StrExcludeEncloseRev(ByVal Txt As String, ByVal Open As String, ByVal Close As String, Optional ByVal N As Integer = 0) As String
        Dim i, j As Integer
        If Not FindEncloseRev(Txt, Open, Close, N, i, j) Then Return Txt
        Return Left(Txt, i - 1) & Mid(Txt, j + Len(Close))
    End Function

    '両端のダブルクォートを除きます
    Public Function StrExcludeDblQuart(ByVal Txt As String) As String
        ' Quotes are stripped only as a pair at both ends; a single `"` or a one-sided quote is
        ' returned as is.
        If Len(Txt) >= 2 AndAlso Left(Txt, 1) = """" AndAlso Right(Txt, 1) = """" Then Return Mid(Txt, 2, Len(Txt) - 2)
        Return Txt
    End Function

    '前後の空白(半角・全角・タブ)を除きます
    Public Function Get_Trim(ByVal Txt As String) As String
        ' Removes half-width spaces, tabs and full-width ideographic spaces; CR, LF and other
        ' whitespace stay.
        Return Txt.Trim(" "c, vbTab(0), "　"c)
    End Function

    '行頭のインデント文字の数
    Public Function Get_Indent(ByVal Txt As String, ByVal Ind As String) As Integer
        Dim Cnt As Integer = 0
        ' Counts whole repeats of Ind from the first character: "    x" with Ind of two spaces
        ' gives 2.
        Do While Mid(Txt, Cnt * Len(Ind) + 1, Len(Ind)) = Ind
            Cnt += 1
        Loop
        Return Cnt
    End Function

    '値のバイト数
    Public Function LenB(ByVal Value As Object) As Integer
        ' Gives the unmanaged size of the boxed value, such as 4 for an Integer or 8 for a Double.
        Return Runtime.InteropServices.Marshal.SizeOf(Value)
    End Function

End Module
