Imports DemoVB
Imports Greatis.FormDesigner

Public Class DesignerDemoTests
    <Fact>
    Public Sub NewOpensADesignedFormAndTurnsDesignAndSaveOn()
        Using demo As New DesignerDemo
            demo.Show()
            Click(demo, "miNewForm_Click")
            Dim designer As Designer = Field(Of Designer)(demo, "Designer1")
            Assert.NotNull(designer.DesignedForm)
            Assert.True(designer.DesignedForm.Visible)
            Assert.True(Field(Of ToolBarButton)(demo, "tbDesign").Enabled)
            Assert.True(Field(Of ToolBarButton)(demo, "tbSaveForm").Enabled)
            Assert.True(Field(Of MenuItem)(demo, "miDesign").Enabled)
            designer.DesignedForm.Dispose()
        End Using
    End Sub
End Class
