Partial Class DataSetTableManagerDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Private listBoxTables As ListBox
    Private WithEvents btnJoin As Button
    Private WithEvents btnUnion As Button
    Private WithEvents btnProduct As Button
    Private WithEvents btnMerge As Button
    Private WithEvents btnCreateRelation As Button
    Private WithEvents btnRename As Button
    Private WithEvents btnRemove As Button

    Private Sub InitializeComponent()
        Me.Text = "DataSet Table Manager"
        Me.Size = New Size(600, 400)

        listBoxTables = New ListBox With {
            .SelectionMode = SelectionMode.MultiExtended,
            .Dock = DockStyle.Left,
            .Width = 200
        }

        btnJoin = New Button With {.Text = "Join", .Top = 10, .Left = 220, .Width = 100}
        btnUnion = New Button With {.Text = "Union", .Top = 40, .Left = 220, .Width = 100}
        btnProduct = New Button With {.Text = "Product", .Top = 70, .Left = 220, .Width = 100}
        btnMerge = New Button With {.Text = "Merge", .Top = 100, .Left = 220, .Width = 100}
        btnCreateRelation = New Button With {.Text = "Create Relation", .Top = 130, .Left = 220, .Width = 100}
        btnRename = New Button With {.Text = "Rename", .Top = 160, .Left = 220, .Width = 100}
        btnRemove = New Button With {.Text = "Remove", .Top = 190, .Left = 220, .Width = 100}

        Me.Controls.AddRange({listBoxTables, btnJoin, btnUnion, btnProduct, btnMerge, btnCreateRelation, btnRename, btnRemove})
    End Sub

End Class
