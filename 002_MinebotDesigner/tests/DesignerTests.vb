''' <summary>
''' One test per job of the designer, driven through Form1's menus, cells and dialogs.
''' </summary>
Public Class DesignerTests
    ''' <summary>
    ''' The two answers are width then height, and a width of 0 ends up as one column: both cells
    ''' sit at x 10, one under the other, 19 pixels apart.
    ''' </summary>
    <Fact> Sub NewAsksWidthThenHeightAndAZeroGivesOne()
        Run(Sub(f)
                Say("0", "2") : Menu(f, "New")
                Assert.Equal({New Point(10, 28), New Point(10, 47)}, Cells(f).Select(Function(c) c.Location))
                Raise(Cells(f)(0), "Click") ' no block chosen yet: the cell stays unpainted
                Assert.Equal(Control.DefaultBackColor, Cells(f)(0).BackColor)
            End Sub)
    End Sub

    <Fact> Sub SelectorSetsTheBlockAndAClickPaintsIt()
        Run(Sub(f)
                Say("2", "1") : Menu(f, "New")
                ' The layer is two cells side by side. Only cell 1 is clicked, so only it takes
                ' Stone's colour, LightSlateGray, and the selector menu item then shows the chosen
                ' block's name.
                Paint(f, "Stone", 1)
                Assert.Equal("Stone", f.currentmaterial)
                Assert.Equal("Stone", Item(f, "ClickToSelectBlock").Text)
                Assert.Equal({False, True}, Cells(f).Select(Function(c) c.BackColor = Color.LightSlateGray))
            End Sub)
    End Sub

    <Fact> Sub DragModePaintsOnEnterAndTogglesByMenuOrRightClick()
        Run(Sub(f)
                Say("4", "1") : Menu(f, "New")
                Choose(f, "Dirt")
                Dim c = Cells(f)
                ' Trace: cell 0 is entered before drag mode is on and stays plain. Cell 1 is
                ' entered with it on and turns Brown for Dirt. The menu turns it off for cell 2,
                ' and a right click on the form turns it on again for cell 3, giving False, True,
                ' False, True.
                Raise(c(0), "MouseEnter")
                Menu(f, "ClickHereToActivateDragmode")
                Assert.Equal("Click here to deactivate Dragmode", Item(f, "ClickHereToActivateDragmode").Text)
                Raise(c(1), "MouseEnter")
                Menu(f, "ClickHereToActivateDragmode")
                Raise(c(2), "MouseEnter")
                Raise(f, "MouseClick", New MouseEventArgs(MouseButtons.Right, 1, 600, 300, 0))
                Raise(c(3), "MouseEnter")
                Assert.Equal({False, True, False, True}, c.Select(Function(p) p.BackColor = Color.Brown))
            End Sub)
    End Sub

    ' The first file carries "%" (extra files); blank cells are spaces; palette slots are digits.
    <Fact> Sub SaveAndSaveAsWriteOneFilePerLayer()
        Run(Sub(f)
                Say("3", "2") : Menu(f, "New")
                Paint(f, "Stone", 0, 5)
                Paint(f, "Dirt", 1)
                Say("2", "1") : Menu(f, "AddLayer")
                Paint(f, "Sand", 0)
                Paint(f, "Brick", 1)
                ' Each save answers the file dialog with a path and the next box with OK, so an
                ' unnamed design makes Save ask for a path just as SaveAs does.
                Say(InDir("house.txt"), "OK") : Menu(f, "Save")
                Say(InDir("barn.txt"), "OK") : Menu(f, "SaveAs")
                For Each n In {"house", "barn"}
                    ' The header "&2,3:" gives rows then columns. Digit 1 is the first listed
                    ' block (stone) and 2 the second (dirt), so cells 0 and 1 read "12 " and cell
                    ' 5, the last of the second row, reads "  1".
                    Assert.Equal({"&2,3:", "#stone", "#dirt", "%1", "12 ", "  1"}, Lines(n & ".txt"))
                    Assert.Equal({"&1,2:", "#sand", "#brick", "12"}, Lines(n & "_2.txt"))
                Next
                Assert.Equal({"Saved!", "Saved!"}, Said)
            End Sub)
    End Sub

    <Fact> Sub OpenReplacesTheDesignWithEveryLayerOfTheFiles()
        Run(Sub(f)
                ' Here stone is 1 and dirt is 2, and "%1" means one more file, hut_2.txt. After
                ' Open the three cells read stone LightSlateGray, blank default, dirt Brown.
                File.WriteAllLines(InDir("hut.txt"), {"&1,3:", "#stone", "#dirt", "%1", "1 2"})
                File.WriteAllLines(InDir("hut_2.txt"), {"&1,2:", "#gold", " 1"})
                Say("4", "4") : Menu(f, "New")
                Say(InDir("hut.txt"), "OK") : Menu(f, "Open")
                Assert.Equal({Color.LightSlateGray, Control.DefaultBackColor, Color.Brown}, Cells(f).Select(Function(c) c.BackColor))
                Menu(f, "NextLayer")
                Assert.Equal({Control.DefaultBackColor, Color.Gold}, Cells(f).Select(Function(c) c.BackColor))
                Say(InDir("copy.txt"), "OK") : Menu(f, "SaveAs")
                ' Saving the opened design under a new name gives both files back line for line.
                Assert.Equal(Lines("hut.txt"), Lines("copy.txt"))
                Assert.Equal(Lines("hut_2.txt"), Lines("copy_2.txt"))
                Assert.Equal({"Loaded!", "Saved!"}, Said)
                ' A missing layer file is shown, and the form is usable again.
                File.Delete(InDir("hut_2.txt"))
                Say(InDir("hut.txt"), "OK") : Menu(f, "Open")
                ' Said(0) and Said(1) are the two messages above, so the third box shown carries
                ' the error for the deleted hut_2.txt.
                Assert.StartsWith("Could not find file", Said(2))
                Assert.True(f.Enabled)
            End Sub)
    End Sub

    <Fact> Sub AddLayerRemoveLayerAndTheCount()
        Run(Sub(f)
                Say("2", "1") : Menu(f, "New")
                Say("3", "1") : Menu(f, "AddLayer")
                ' The added 3-by-1 layer is the one shown, hence three cells. RemoveLayer drops
                ' the shown layer, and the first layer's two cells come back.
                Assert.Equal(3, Cells(f).Count)
                Say("OK") : Menu(f, "Layers1")
                Menu(f, "RemoveLayer")
                Assert.Equal(2, Cells(f).Count)
                Menu(f, "RemoveLayer") ' on the first layer: nothing
                Say("OK") : Menu(f, "Layers1")
                Assert.Equal({"You have 2 layers.", "You have 1 layers."}, Said)
            End Sub)
    End Sub

    <Fact> Sub FirstNextLastPreviousShowThatLayer()
        Run(Sub(f)
                For Each m In {"FirstLayer", "LastLayer", "PreviousLayer", "RemoveLayer", "AddLayer"} : Menu(f, m) : Next ' no design: nothing
                Say("1", "1") : Menu(f, "New")
                Say("2", "1") : Menu(f, "AddLayer")
                Say("3", "1") : Menu(f, "AddLayer")
                Dim shown As New List(Of Integer)
                For Each m In {"FirstLayer", "NextLayer", "LastLayer", "PreviousLayer"}
                    ' The layers are 1, 2 and 3 cells wide, so the cell count tells which layer is
                    ' on screen: next from the first gives the second, and previous from the last
                    ' gives the second again.
                    Menu(f, m) : shown.Add(Cells(f).Count)
                Next
                Assert.Equal({1, 2, 3, 2}, shown)
            End Sub)
    End Sub

    <Fact> Sub CloseClosesTheWindow()
        Run(Sub(f)
                Menu(f, "Close")
                ' Close disposes the form instead of only hiding it.
                Assert.True(f.IsDisposed)
            End Sub)
    End Sub

    ' Nine blocks fill a layer's palette: a tenth, also after Open of a layered file, clears the
    ' ninth slot's cells to air and takes its slot; a listed block clears nothing; saving lists
    ' only what is left.
    <Fact> Sub ATenthBlockTakesTheNinthSlot()
        Run(Sub(f)
                Dim names = {"Stone", "Grass", "Dirt", "Cobble stone", "Wood", "Plant", "Still Water", "Gravel", "Gold ore"}
                Say("10", "1") : Menu(f, "New")
                ' Cells 1 to 9 take nine different blocks and fill the palette, with Gold ore in
                ' the ninth slot. Iron ore, painted next on cell 0, clears cell 9 to Transparent.
                For i = 0 To 8 : Paint(f, names(i), i + 1) : Next
                Paint(f, "Iron ore", 0)
                Assert.Equal("Iron ore", Item(f, "ClickToSelectBlock").Text)
                Assert.Equal(Color.Transparent, Cells(f)(9).BackColor)
                Say("1", "1") : Menu(f, "AddLayer")
                Say(InDir("ten.txt"), "OK") : Menu(f, "Save")
                ' The saved list and digits follow first appearance in cell order: Iron ore on
                ' cell 0 is 1, Stone on cell 1 is 2, and so on, while the cleared cell 9 is a
                ' space.
                Assert.Equal({"&1,10:", "#iron ore", "#stone", "#grass", "#dirt", "#cobble stone", "#wood", "#plant", "#still water", "#gravel", "%1", "123456789 "}, Lines("ten.txt"))
                Say(InDir("ten.txt"), "OK") : Menu(f, "Open")
                Paint(f, "Iron", 9)
                Paint(f, "Grass", 1)
                Say("OK") : Menu(f, "Save")
                ' After reopening, Gravel holds the ninth slot, so Iron takes it and clears cell
                ' 8. Grass over cell 1 leaves Stone unused, so Stone is dropped and the eight
                ' remaining blocks renumber, which gives "12234567 8".
                Assert.Equal({"&1,10:", "#iron ore", "#grass", "#dirt", "#cobble stone", "#wood", "#plant", "#still water", "#iron", "%1", "12234567 8"}, Lines("ten.txt"))
            End Sub)
    End Sub

    ' A file without "%" is one layer; New → Yes saves it back there, and the new design is unnamed.
    <Fact> Sub AnOpenedOneLayerFileSavesBackToItself()
        Run(Sub(f)
                File.WriteAllLines(InDir("one.txt"), {"&1,2:", "#stone", "1 "})
                Say(InDir("one.txt"), "OK") : Menu(f, "Open")
                Paint(f, "Dirt", 1)
                Say("OK") : Menu(f, "Layers1")
                ' Answers go in order: Yes to saving the open design, OK to the next box, then
                ' width and height. No file dialog is answered, since the design already has its
                ' file.
                Say("Yes", "OK", "1", "1") : Menu(f, "New")
                ' one.txt had no "%" line, so it is written back as one layer, now with dirt on
                ' cell 1.
                Assert.Equal({"&1,2:", "#stone", "#dirt", "12"}, Lines("one.txt"))
                Paint(f, "Stone", 0)
                Say(InDir("new.txt"), "OK") : Menu(f, "Save")
                ' new.txt exists only because Save asked for a path, so the new design had no file
                ' of its own.
                Assert.Equal({"&1,1:", "#stone", "1"}, Lines("new.txt"))
                ' Said(0) is the message from Open, so Said(1) is the layer count.
                Assert.Equal("You have 1 layers.", Said(1))
            End Sub)
    End Sub

    <Fact> Sub NewAgainStartsFromOneEmptyLayer()
        Run(Sub(f)
                Say("3", "2") : Menu(f, "New")
                ' No drops the 3-by-2 design without saving. Width 2 and height 0 then give two
                ' cells in one row.
                Say("No", "2", "0") : Menu(f, "New")
                Assert.Equal(2, Cells(f).Count)
                Menu(f, "Open") : Menu(f, "Save") ' both dialogs cancelled: nothing changes
                Say(InDir("n.txt"), "OK") : Menu(f, "Save")
                ' With no block used, the file has no palette lines, and with one layer it has no
                ' "%" line. Each blank cell is a space.
                Assert.Equal({"&1,2:", "  "}, Lines("n.txt"))
            End Sub)
    End Sub

    <Fact> Sub NewOnAnUnsavedDesignSavesIntoTheChosenFolder()
        Run(Sub(f)
                Say("1", "1") : Menu(f, "New")
                Paint(f, "Stone", 0)
                ' Answers go in order: Yes to saving, the path for the save dialog, OK, then width
                ' 2 and height 1 for the new design.
                Say("Yes", InDir("plan.txt"), "OK", "2", "1") : Menu(f, "New")
                Assert.Equal({"&1,1:", "#stone", "1"}, Lines("plan.txt"))
                Assert.Equal(2, Cells(f).Count)
            End Sub)
    End Sub
End Class
