''' <summary>
''' Tool strip helpers: one computes the width left for a spring item after the other items, the
''' other finds a drop-down entry's position by its text.
''' </summary>
Module MyTst
    '''<summary>ｽﾌﾟﾘﾝｸﾞ表示の適正幅を返す</summary> 
    Public Function GetSpringWidth(ObjTs As System.Windows.Forms.ToolStrip, ObjIt As System.Windows.Forms.ToolStripItem, Optional FlgDsp As Boolean = False) As System.Drawing.Size
        Dim WidthTotal As Integer           'ｽﾌﾟﾘﾝｸﾞ以外の表示幅
        For Each ItmTc As System.Windows.Forms.ToolStripItem In ObjTs.Items
            ' Items are told apart by Name, so any item sharing the target's name is excluded;
            ' FlgDsp True skips hidden items. E.g. display width 500 with others totalling 120
            ' gives 374.
            If ItmTc.Name <> ObjIt.Name Then                                'ｽﾌﾟﾘﾝｸﾞ以外が
                If (FlgDsp = False) OrElse (ItmTc.Visible = True) Then      '非表示のものは考慮に入れない？
                    WidthTotal += ItmTc.Size.Width + ItmTc.Margin.Horizontal        '表示中はその幅を足す
                End If
            End If
        Next

        'ｺﾝﾃﾅの幅からｽﾌﾟﾘﾝｸﾞ以外の幅を引いて6を引く(ちょっと隙間にするため)
        Return New System.Drawing.Size(ObjTs.DisplayRectangle.Width - WidthTotal - 6, ObjIt.Height)
    End Function
    ''' <summary>
    ''' Menu配下のインデックスを返す
    ''' </summary>
    Public Function GetMenuIndex(Obj As System.Windows.Forms.ToolStripSplitButton,
                                    Men As System.Windows.Forms.ToolStripItem) As Integer
        For Idx As Integer = 0 To Obj.DropDownItems.Count - 1
            ' Matches by Text, returning the first equal entry or -1.
            If Obj.DropDownItems.Item(Idx).Text = Men.Text Then Return Idx
        Next
        Return -1
    End Function

End Module
