''' <summary>
''' Helpers for growable arrays and for text lists joined by a separator. The typed Add wrappers all
''' go through one generic Add, which creates or extends the caller's array in place through ByRef.
''' The Have functions give a zero-based index, or -1 when nothing is found.
''' </summary>
Module MyArr

    '配列の末尾に追加(Nothingの配列は１要素の配列になる)
    Public Sub AddStr(ByRef Arr() As String, ByVal Value As String)
        Add(Arr, Value)
    End Sub
    Public Sub AddInt(ByRef Arr() As Integer, ByVal Value As Integer)
        Add(Arr, Value)
    End Sub
    Public Sub AddDate(ByRef Arr() As Date, ByVal Value As Date)
        Add(Arr, Value)
    End Sub
    Private Sub Add(Of T)(ByRef Arr() As T, ByVal Value As T)
        If IsNothing(Arr) Then
            Arr = {Value}
        Else
            ' Setting the upper bound to the old length grows the array by exactly one: with
            ' length 3 the bounds become 0..3 and the value lands at index 3. Every call copies
            ' the whole array.
            ReDim Preserve Arr(Arr.Length)
            Arr(Arr.Length - 1) = Value
        End If
    End Sub

    '配列内の位置(無ければ-1)
    Public Function HaveStr(ByVal Arr() As String, ByVal Value As String) As Integer
        If IsNothing(Arr) Then Return -1
        Return Array.IndexOf(Arr, Value)
    End Function

    '区切りリストの末尾に追加
    Public Function AddText(ByVal List As String, ByVal Item As String, ByVal Sep As String) As String
        ' An empty list gives Item alone, so no separator leads: "" then "a" gives "a", and adding
        ' "b" gives "a,b".
        If List = "" Then Return Item
        Return List & Sep & Item
    End Function

    '区切りリスト内の位置(無ければ-1)
    Public Function HaveText(ByVal List As String, ByVal Item As String, ByVal Sep As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As Integer
        ' Split of an empty List yields one empty element, so looking up "" in "" returns 0.
        Dim Sp() As String = Split(List, Sep)
        For i As Integer = 0 To UBound(Sp)
            If StrComp(Sp(i), Item, Compare) = 0 Then Return i
        Next
        Return -1
    End Function

    '指定位置のバイトを削除
    Public Sub DelByte(ByRef Arr() As Byte, ByVal Index As Integer)
        ' A Nothing array, or an Index outside 0..Length-1, throws here.
        Dim Lst As New List(Of Byte)(Arr)
        Lst.RemoveAt(Index)
        Arr = Lst.ToArray()
    End Sub

End Module
