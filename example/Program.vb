''' <summary>
''' The library's example: a form with an AdvancedComboBox whose second item is disabled, pictures
''' from an ImageList made in code, and a label that shows each accepted pick.
''' </summary>
Module Program
    Sub Main()
        Dim form As New Form()
        form.Text = "AdvancedComboBox example"
        Dim pictures As New ImageList()
        pictures.ImageSize = New Size(16, 16)
        For Each colour As Color In {Color.Red, Color.SeaGreen}
            Dim picture As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(picture)
                g.Clear(colour)
            End Using
            pictures.Images.Add(picture)
        Next

        Dim box As New AdvancedComboBox.AdvancedComboBox()
        box.SetBounds(12, 12, 200, 24)
        box.ImageList = pictures
        box.Items.Add("Apple")
        box.Items.Add("Banana (sold out)")
        box.Items.Add("Cherry")
        box.Items(0).ImageIndex = 0
        box.Items(1).Enabled = False
        box.Items(2).ImageIndex = 1

        Dim picked As New Label()
        picked.SetBounds(12, 48, 200, 24)
        picked.Text = "Nothing picked"
        AddHandler box.SelectedIndexChanged,
            Sub()
                If box.SelectedItem Is Nothing Then picked.Text = "Nothing picked" Else picked.Text = "Picked: " & box.SelectedItem.Text
            End Sub

        form.Controls.Add(box)
        form.Controls.Add(picked)
        Application.Run(form)
    End Sub
End Module
