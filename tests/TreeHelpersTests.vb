Imports System.Windows.Controls
Imports PDF_Move
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class TreeHelpersTests

    <Fact>
    Public Sub AncestorsAreListedNearestFirstUpToTheRoot()
        Dim text As New TextBlock, stack As New StackPanel, grid As New Grid
        stack.Children.Add(text)
        grid.Children.Add(stack)
        ' The list runs nearest first, stack then grid, and stops at grid, which has no parent and
        ' so gives Nothing.
        Assert.Equal(New Object() {stack, grid}, GetVisualAncestors(text))
        Assert.Null(GetVisualParent(grid))
    End Sub

End Class
