''' <summary>
''' Checks the form helpers of clsMyApp: recursive control lookup and listing, form sizing and
''' placement, and combo box position and code helpers.
''' </summary>
Public Class FormTests
    <Fact>
    Public Sub ControlsAreFoundDepthFirst()
        Dim app As New clsMyApp
        Dim frm As New Form, grp As New GroupBox With {.Name = "grp"}, inner As New TextBox With {.Name = "txtMa"}
        grp.Controls.Add(inner)
        frm.Controls.Add(grp)
        frm.Controls.Add(New Button With {.Name = "cmdLuu"})
        ' The text box nested in the group box is found, so the search goes into child containers.
        Assert.Same(inner, app.FindControlInForm(frm.Controls, "txtMa"))
        Assert.Null(app.FindControlInForm(frm.Controls, "txtKhac"))
        Dim all As New List(Of Object)
        app.AddControlInForm(frm.Controls, all)
        Assert.Equal(3, all.Count)
        ' The list holds each container before its children: grp, then txtMa, then cmdLuu.
        Assert.Same(inner, all(1))

        app.FormStyle_Size(frm)
        Assert.Equal(950, frm.Width)
        Assert.Equal(600, frm.Height)
        Assert.Equal(4, frm.Top)
        ' The form is centred across the screen, to within one pixel.
        Assert.Equal((Screen.GetBounds(frm).Width - 950) \ 2, frm.Left, 1)
    End Sub

    <Fact>
    Public Sub ComboPositionsAndCodes()
        Dim app As New clsMyApp
        Dim cbo As New ComboBox
        cbo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5"})
        app.PosComboBox(cbo, 0)
        Assert.Equal(0, app.GetItemData(cbo))
        app.PosComboBox(cbo, 3)
        Assert.Equal(3, app.GetItemData(cbo))
        Assert.Equal(12, app.GetItemDataKBNPL(cbo))
        ' A position past the last item leaves the selection at 3.
        app.PosComboBox(cbo, 9)
        Assert.Equal(3, cbo.SelectedIndex)
        cbo.SelectedIndex = 4
        Assert.Equal(2, app.GetItemDataKBNPL(cbo))
        cbo.SelectedIndex = -1
        ' With nothing selected, the two helpers give -1 and 0.
        Assert.Equal(-1, app.GetItemData(cbo))
        Assert.Equal(0, app.GetItemDataKBNPL(cbo))
    End Sub
End Class
