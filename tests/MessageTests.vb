Imports WakuVaccine

Public Class MessageTests
    <Fact>
    Public Sub ASecondMessageForAnElementReplacesTheFirstAndClearEmptiesThem()
        ' Messages live in shared module state, so this test clears it first rather than inherit
        ' entries from other tests.
        MyEdg.Message_Clear()
        MyEdg.Message_Add("login_id,123")
        MyEdg.Message_Add("login_pwd,19600401")
        MyEdg.Message_Add("login_id,456")
        Assert.Equal("456", MyEdg.Message_Get("login_id"))
        Assert.Equal("19600401", MyEdg.Message_Get("login_pwd"))
        Assert.Null(MyEdg.Message_Get("btn_Search_Medical"))
        ' Only the first comma splits the element name from the text; later commas stay in the
        ' message.
        MyEdg.Message_Add("medical_institution_name,市民会館,大ホール")
        Assert.Equal("市民会館,大ホール", MyEdg.Message_Get("medical_institution_name"))
        MyEdg.Message_Clear()
        Assert.Null(MyEdg.Message_Get("login_id"))
    End Sub
End Class
