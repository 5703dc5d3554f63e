Imports System.Reflection
Imports WakuVaccine

''' <summary>The shared helper modules, each on the input that used to break it.</summary>
Public Class HelperTests
    <Fact>
    Public Sub SortsGiveEveryIndexOnceAndANullListGivesNothing()
        ' Worked example, descending: index 2 (Jan 3) comes first, then index 0 (Jan 2), then the
        ' two MinValue ties in their original order, 1 then 3.
        Dim Dates() As Date = {#1/2/2021#, Date.MinValue, #1/3/2021#, Date.MinValue}
        Assert.Equal(New Integer() {2, 0, 1, 3}, MySrt.Get_SortDate(Dates, SortOrder.Descending))
        Assert.Null(MySrt.Get_SortInteger(Nothing, SortOrder.Ascending))
    End Sub

    <Fact>
    Public Sub HtmlTextIsEscapedOnceTheEarliestTagIsTakenAndLinksSortByType()
        Assert.Equal("&quot;a&quot;&amp;b", MyWeb.Convert_HTMLSpecialCharFromNormal("""a""&b"))
        ' "&amp;lt;" must come back as "&lt;", not "<", which shows the text is decoded in a
        ' single pass.
        Assert.Equal("""a""&lt;", MyWeb.Convert_HTMLSpecialChar("&quot;a&quot;&amp;lt;"))
        ' With "th,td" and index 1, the th comes before the td in the text, so its content h is
        ' returned.
        Assert.Equal("h", MyWeb.HtmlTagGets("<tr><th>h</th><td>d</td></tr>", 1, "th,td"))
        ' The result (x.css, z.htm, y.pdf) is not the order the links appear in the source.
        Assert.Equal(New String() {"x.css", "z.htm", "y.pdf"}, MyWeb.WebBrowser_GetLinks("<a href=""x.css"">1</a><a href=""y.pdf"">2</a><a href=""z.htm"">3</a>", FlgLnk:=MyWeb.EnumWebLinkAbstract.SORT_FILETYPE))
    End Sub

    <Fact>
    Public Sub AutoCompleteFilesSkipLinesWithoutAColonAndKeepTheWholeText()
        Dim F As String = IO.Path.GetTempFileName()
        ' Only the two key:value lines give texts, even though the first line also holds colons;
        ' "time:10:30" shows the text is cut at the first colon only.
        IO.File.WriteAllLines(F, {"""http://127.0.0.1/*""", "", "login_id:123", "no colon", "time:10:30"})
        MyEdg.AutoComplete_Load(F)
        MyWeb.AutoComplete_Load(F)
        ' Both modules load the file, but only MyEdg's private AutoInputText is read, by
        ' reflection.
        Dim Texts = CType(GetType(MyEdg).GetField("AutoInputText", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), String())
        Assert.Equal(New String() {"123", "10:30"}, Texts)
    End Sub

    <Fact>
    Public Sub ADropDownListSavedAndLoadedKeepsItsItems()
        Dim F As String = IO.Path.GetTempFileName()
        ' With DropDownList no text can be typed in, so the items are restored after Clear only if
        ' Save wrote them to the file.
        Dim Cmb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Cmb.Items.AddRange(New Object() {"a", "b"})
        Cmb.SelectedIndex = 1
        MyCmb.Save(Cmb, F)
        Cmb.Items.Clear()
        MyCmb.Load(Cmb, F)
        Assert.Equal(New Object() {"a", "b"}, Cmb.Items.Cast(Of Object)().ToArray())
    End Sub

    <Fact>
    Public Sub WritingACsvLeavesTheCallersCellsAsTheyWere()
        ' The cell holds double quotes, which CSV quoting doubles; the test checks that the
        ' caller's array is left unchanged.
        Dim Chart(0, 0) As String
        Chart(0, 0) = "say ""hi"""
        Assert.True(MyFil.WriteCsvFromArray(IO.Path.GetTempFileName(), Chart))
        Assert.Equal("say ""hi""", Chart(0, 0))
    End Sub

    <Fact>
    Public Sub ABrowserThatIsNotInstalledHasNoFolder()
        ' An unknown name gives the empty string, not Nothing.
        Assert.Equal("", MySys.GetAppFolder("VV"))
    End Sub
End Class
