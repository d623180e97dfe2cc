''' <summary>
''' Lets the user pick a block material. Loading the form fills ComboBox1 with a fixed list of
''' material names. Clicking Button1 copies ComboBox1's text into Form1.currentmaterial, then calls
''' Form1.updatematerial, so that call already sees the new value. The selector then closes itself.
''' </summary>
Public Class Selector

    Private Sub Selector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.Items.AddRange(New Object() {"Air", "Stone", "Grass", "Dirt", "Cobble stone", "Wood", "Plant", "Still Water", _
 "Still Lava", "Sand", "Gravel", "Gold ore", "Iron ore", "Coal", "Tree", "Leaves", "Sponge", "Glass", "Red Cloth", "Orange Cloth", _
 "Yellow Cloth", "Light Green Cloth", "Green Cloth", "Blue green cloth", "cyan cloth", "blue cloth", "purple cloth", _
 "indigo cloth", "Violet cloth", "Magenta cloth", "pink cloth", "black cloth", "gray cloth", "white cloth", "yellow flower", "red flower", _
 "brown shroom", "red shroom", "Gold", "Iron", "Double Stair", "Stair", "Brick", "TNT", "Books", "Mossy cobble stone", "Obsidian"})

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Form1.currentmaterial = ComboBox1.Text
        Form1.updatematerial()
        Me.Close()
    End Sub
End Class
