<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub TheStartupFormIsCreatedWithItsIconAndControls()
        ' Only constructed, not shown, so Load and its licence check never run.
        Using form As New Form1()
            Assert.NotNull(form.Icon)
            Assert.Equal("レビュー収集", form.Button1.Text)
            Assert.Equal("入力待ちです", form.ToolStripStatusLabel1.Text)
        End Using
    End Sub
End Class
