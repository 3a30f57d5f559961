Partial Class AdvancedComboBox
    Inherits System.Windows.Forms.ComboBox

    Private Sub InitializeComponent()
        MyBase.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        MyBase.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

End Class
