Imports SYMENIA.View
Imports Xunit

Public Class ViewTests

    <Fact>
    Public Sub CustomView_EntityVisibilityDefault_LeavesEntitiesShown()
        ' A new view defers to each entity's own visibility; only a custom entry hides one
        Dim view As New CustomView()
        view.CustomVisibility.Add(5, False)
        Assert.True(view.IsEntityVisible(7))
        Assert.False(view.IsEntityVisible(5))
    End Sub

End Class
