' Saves a ComboBox's text and items to a text file, loads them back, and offers helpers for
' history, selection and removal. Save writes the text as the first line and then one item per
' line, and Load reads that same layout back. History puts the newest entry first and keeps the
' list below 100 items.
Imports System.IO
Imports System.Text

Module MyCmb

    '[ComboBox保存]================================================================
    Public Sub Save(ByRef Ctr As ComboBox, ByVal FileName As String)
        ' Overwrites any existing file. The first line is always the current text, even when
        ' empty, because Load treats the first non-comment line as the text.
        Dim sw As New StreamWriter(FileName, False, Encoding.Default)
        Dim i As Integer

        '現在のテキストを保存
        sw.WriteLine(Ctr.Text)

        For i = 0 To Ctr.Items.Count - 1
            sw.WriteLine(Ctr.Items(i).ToString())
        Next
        sw.Close()

    End Sub

    '[ComboBox読み込み]================================================================
    Public Function Load(ByRef Obj As ComboBox, ByVal FileName As String, _
        Optional ByVal FlgCmt As Boolean = False, Optional ByVal FlgTxt As Boolean = True) As Object
        Dim sr As StreamReader
        Dim i As Integer
        Dim Txt As String = ""

        If System.IO.File.Exists(FileName) = False Then
            ' A missing file gives False instead of an exception. Success gives True.
            Return False
        End If

        sr = New StreamReader(FileName, Encoding.Default)

        '先頭の項目はコントロールのTextに格納
        While sr.EndOfStream = False
            Txt = sr.ReadLine()
            ' Leading lines starting with // are skipped, and the first other line becomes the
            ' text. If every line is such a comment, Txt keeps the last one.
            If Left(Txt, 2) <> "//" Then Exit While
        End While
        '選択OFFの場合
        If Obj.DropDownStyle = ComboBoxStyle.DropDownList Then GoTo LOOP_1
        Obj.Text = Txt
        GoTo LOOP_1

LOOP_0:
        Txt = sr.ReadLine()
        ' Without FlgCmt, later lines starting with // are added as items unchanged. With it, each
        ' line is cut before its first // and passed to Get_Trim.
        If FlgCmt Then  '途中コメント処理
            If 0 <> InStr(1, Txt, "//") Then _
                Txt = Get_Trim(Left(Txt, InStr(1, Txt, "//") - 1))
        End If
        Obj.Items.Add(Txt)
LOOP_1:
        ' For a DropDownList the first saved line (the text) is skipped like for the other styles,
        ' but it does not become the Text.
        If sr.EndOfStream = False Then GoTo LOOP_0

        sr.Close()

        ' With FlgTxt False, the loaded text is discarded and no item is selected.
        If FlgTxt = False Then
            Obj.Text = ""
            Return True
        End If

        '項目を選択
        For i = 0 To Obj.Items.Count - 1
            ' Only the first equal item is selected. If none matches, SelectedIndex is left
            ' untouched.
            If Obj.Items(i).ToString() = Obj.Text Then
                Obj.SelectedIndex = i
                Exit For
            End If
        Next

        Return True
    End Function

    '[ComboBox履歴(先頭挿入)]==========================================================
    Public Sub History(ByVal Obj As ComboBox, Optional ByVal FlgUnq As Boolean = False)
        Dim Txt As String, i As Integer

        If Obj.Text = "" Then GoTo LOOP_1

        Txt = Obj.Text

        '既存データを削除
        If FlgUnq Then
            ' Only the first equal item is removed, so older duplicates can remain.
            For i = 0 To Obj.Items.Count - 1
                If Obj.Items(i).ToString() = Txt Then
                    Obj.Items.RemoveAt(i)
                    Exit For
                End If
            Next
        End If

        '先頭に挿入
        Obj.Items.Insert(0, Txt)
        Obj.Text = Obj.Items(0).ToString()
LOOP_1:
        '履歴を100件未満に制限
        While 100 <= Obj.Items.Count
            Obj.Items.RemoveAt(Obj.Items.Count - 1)
        End While
    End Sub

    '[ComboBox選択値設定]==============================================================
    Public Sub SetValue(ByVal Obj As ComboBox, ByVal Txt As String, Optional ByVal Def As Integer = 0)
        If Obj.Items.IndexOf(Txt) >= 0 Then
            Obj.Text = Txt
            Exit Sub
        End If
        If Obj.Items.Count <= 0 Then Exit Sub
        ' Def must be a valid index whenever the list has items.
        Obj.SelectedIndex = Def
    End Sub

    '[ComboBox項目削除]================================================================
    Public Sub RemoveText(ByVal Obj As ComboBox, ByVal Txt As String)
        ' Walks backwards so that RemoveAt never shifts items not yet checked, which lets every
        ' equal item be removed.
        For i As Integer = Obj.Items.Count - 1 To 0 Step -1
            If Obj.Items(i).ToString() = Txt Then
                Obj.Items.RemoveAt(i)
            End If
        Next
    End Sub

End Module
