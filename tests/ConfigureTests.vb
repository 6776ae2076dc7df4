''' <summary>
''' Drives FrmConfigure through a live message loop and checks three things: the filters stored in
''' the registry show in TreeView2 under their categories, the edits that RetrieveValues takes back
''' are what WriteValues stores and ReadValues loads, and closing with a change asks a question
''' whose answer decides whether the window stays and what is saved. Each test starts from
''' ClearRegistry and ReadValues, so Module1's shared state from earlier tests does not leak in.
''' </summary>
Public Class ConfigureTests

    ' Closes the window and answers its question with the button named.
    Private Shared Sub CloseAnswering(ByVal form As Form, ByVal answer As String)
        ' The question that Close raises is answered from the timer's Tick, so the timer has to be
        ' running before Close is called.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ' ToArray takes a snapshot first, because clicking the answer
                                   ' closes a form and changes Application.OpenForms.
                                   For Each question As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToArray()
                                       ' Stopping before the click keeps a later Tick from looking
                                       ' for the button again.
                                       timer.Stop()
                                       question.Controls.OfType(Of Button)().First(Function(b) b.Text = answer).PerformClick()
                                   Next
                               End Sub
        timer.Start()
        form.Close()
        timer.Dispose()
    End Sub

    <Fact>
    Public Sub TheWindowShowsTheStoredFiltersAndWhatItRetrievesIsSaved()
        ClearRegistry()
        Module1.ReadValues()
        SetFilters("ID", "4625", "SO", "Disk", "ME", "full")
        Module1.WriteValues()

        Dim form As New FrmConfigure()
        form.Show()
        Application.DoEvents()
        Dim shown As New List(Of String)
        For Each category As TreeNode In form.TreeView2.Nodes
            For Each filter As TreeNode In category.Nodes
                shown.Add(category.Text & ": " & filter.Text)
            Next
        Next
        ' The order is the tree's category order, not the order the filters were stored in.
        Assert.Equal({"Event ID: 4625", "Event Message: full", "Event Source: Disk"}, shown)
        Assert.True(form.RadioButton47.Checked)

        ' Category 4 holds Type filters and category 3 Source filters, as the final filter list
        ' shows: Warning arrives as TY and Disk is gone.
        form.TreeView2.Nodes(4).Nodes.Add("Warning")
        form.TreeView2.Nodes(3).Nodes(0).Remove()
        form.CheckBox2.Checked = True
        ' RetrieveValues is private, so reflection calls it; True means the form's values were
        ' accepted into Module1.
        Assert.True(GetType(FrmConfigure).GetMethod("RetrieveValues", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, Nothing))
        Module1.WriteValues()
        form.Dispose()

        Module1.ReadValues()
        Assert.True(Module1.LoggingEnabled)
        Assert.Equal({"ID 4625", "ME full", "TY Warning"}, LoadedFilters())
    End Sub

    <Fact>
    Public Sub CancelOnClosingKeepsTheWindowAndYesSavesIt()
        ClearRegistry()
        Module1.ReadValues()
        Dim form As New FrmConfigure()
        form.Show()
        Application.DoEvents()
        form.CheckBox2.Checked = True

        ' Cancel keeps the window open and leaves the unsaved change in place.
        CloseAnswering(form, "Cancel")
        Assert.False(form.IsDisposed)
        Assert.True(form.CheckBox2.Checked)

        CloseAnswering(form, "Yes")
        Assert.True(form.IsDisposed)
        Module1.ReadValues()
        Assert.True(Module1.LoggingEnabled)
    End Sub

End Class
