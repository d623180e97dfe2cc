' Runs a block-grid designer in which each cell is a small Panel whose BackColor encodes a block
' material, with blocka and blockb converting between block names and those colors. A design is a
' list of Layer objects, and only the layer at position currentlayer has its panels on the form.
' The layer menu handlers swap panel sets by removing one layer's panels from Controls and adding
' another's. Saving runs rendertofile, which rebuilds each layer's palette of up to nine names
' with generate_blocklist and writes a header, the palette and rows of palette digits to one text
' file per layer. Loading runs renderfile, which parses those files back, builds panels through
' Generate_Form and colors them from the palette. Generate_Form, updatematerial and recountcolors
' all act on layerlist(currentlayer - 1), so currentlayer must point at the intended layer before
' they are called.
Imports System.IO


Public Class Form1
    Dim bwidth As Integer
    Dim bheight As Integer
    Dim mylist As New List(Of Panel)
    ''' <summary>
    ''' Block name painted into cells by click and drag; it is Public, so other code can set it.
    ''' blocka turns it into the color, and an empty or unknown name paints the unpainted default
    ''' color.
    ''' </summary>
    Public currentmaterial As String = ""
    ''' <summary>
    ''' When True, moving the pointer into a cell paints it; it is toggled by the menu item and by a
    ''' right click on the form or on any cell.
    ''' </summary>
    Dim dragmode As Boolean = False
    ''' <summary>
    ''' Full path of the design without its extension, and Nothing until the design is first saved
    ''' or opened, which makes Save ask for a path. Layer 1 is written to filename.txt and layer n
    ''' to filename_n.txt.
    ''' </summary>
    Dim filename As String

    ''' <summary>
    ''' Set False once a cell is painted or a new design is made; only the New handler reads it, to
    ''' offer saving.
    ''' </summary>
    Dim saved As Boolean = True
    Dim colors As Integer = 0
    Dim blocks(9) As String
    ''' <summary>
    ''' True once the design has more than one layer, set by Add Layer or by a % line while loading;
    ''' it decides whether rendertofile writes the % line.
    ''' </summary>
    Dim layered As Boolean = False
    ''' <summary>
    ''' Layer count; 0 means no design exists yet, which several layer handlers check before
    ''' indexing layerlist.
    ''' </summary>
    Dim layers As Integer = 0
    Dim layerlist As New List(Of Layer)
    ''' <summary>
    ''' 1-based position in layerlist of the layer shown on the form.
    ''' </summary>
    Dim currentlayer As Integer = 0

    ''' <summary>
    ''' Adds currentmaterial to the current layer's palette of at most nine names and shows it on
    ''' the select-block menu item. With room left, a new name other than "Air" takes the next slot.
    ''' With the palette full, recountcolors runs first; if the layer still counts nine, every cell
    ''' holding the slot-9 block is cleared to transparent and slot 9 goes to the new name, so a
    ''' layer never needs a tenth digit.
    ''' </summary>
    Public Sub updatematerial()
        Dim mylayer As Layer = layerlist.Item(currentlayer - 1)
        If mylayer._colors = 9 Then
            If mylayer._blocks.Contains(currentmaterial, StringComparer.OrdinalIgnoreCase) Then
                ClickToSelectBlockToolStripMenuItem.Text = currentmaterial
            Else
                ' recountcolors may lower _colors when painting has removed blocks from the grid;
                ' only if it stays at nine is slot 9 replaced.
                recountcolors()
                If mylayer._colors = 9 Then
                    For Each mybutton As Panel In mylayer._mylist
                        ' blockb returns lower-case names while the palette keeps names as they
                        ' were selected, so both sides are lowered before comparing.
                        If LCase(blockb(mybutton.BackColor)) = LCase(mylayer._blocks(mylayer._colors)) Then
                            mybutton.BackColor = Color.Transparent
                        End If
                    Next
                    mylayer._blocks(mylayer._colors) = currentmaterial
                    ClickToSelectBlockToolStripMenuItem.Text = currentmaterial
                End If
            End If
        Else
            ' Air stays out of the palette because rendertofile writes transparent cells as spaces
            ' rather than digits.
            If Not currentmaterial = "Air" Then
                If mylayer._blocks.Contains(currentmaterial, StringComparer.OrdinalIgnoreCase) Then
                    ClickToSelectBlockToolStripMenuItem.Text = currentmaterial
                Else
                    ' Slots are 1-based: with _colors at 3, the name goes into slot 4 and _colors
                    ' becomes 4.
                    mylayer._colors += 1
                    mylayer._blocks(mylayer._colors) = currentmaterial
                    ClickToSelectBlockToolStripMenuItem.Text = currentmaterial
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts the distinct block names on the current layer's grid in row-major cell order and
    ''' stores a value in _colors. Air and unpainted cells count too, the unpainted ones under
    ''' blockb's unknown result. colorcount starts at 1 and ends one past the names found, so a grid
    ''' of only stone and air gives _colors 3, while eight or more distinct names give 9. The
    ''' palette slots themselves are left unchanged.
    ''' </summary>
    Public Sub recountcolors()
        Dim mylayer As Layer = layerlist.Item(currentlayer - 1)
        Dim names(9) As String
        Dim counter As Integer = 0
        Dim colorcount As Integer = 1
        ' The loops only advance counter through _mylist, which Generate_Form fills row by row, so
        ' _mylist must hold at least _bwidth * _bheight panels.
        For y = 1 To mylayer._bheight
            For x = 1 To mylayer._bwidth
                Dim litem As Panel = mylayer._mylist(counter)
                Dim blockcolor As String = blockb(litem.BackColor)
                Dim listed As Boolean = False
                For slot As Integer = 1 To 9
                    If LCase(names(slot)) = LCase(blockcolor) Then listed = True
                Next
                ' Collection stops once colorcount reaches 9, so names holds at most eight
                ' entries, in slots 1 to 8.
                If Not listed And colorcount <> 9 Then
                    names(colorcount) = blockcolor
                    colorcount += 1
                End If
                counter += 1
            Next
        Next
        ' colorcount cannot pass 9 here, so the value is always stored.
        If colorcount <= 9 Then mylayer._colors = colorcount
    End Sub


    ''' <summary>
    ''' Creates width x height cells for the current layer, each a 16-pixel bordered Panel placed on
    ''' a 19-pixel pitch starting at (10, 28). Each panel goes onto both the form and the layer's
    ''' _mylist in row-major order, the order every reader and writer indexes cells by. In a 3 x 2
    ''' grid, the fourth panel (second row, first column) lands at (10, 47). The caller must already
    ''' have added the layer and set currentlayer to it.
    ''' </summary>
    Private Sub Generate_Form(ByVal width As Integer, ByVal height As Integer)
        Dim mylayer As Layer = layerlist.Item(currentlayer - 1)
        Dim xstart As Integer = 10
        Dim ystart As Integer = 28

        For y = 1 To height Step 1
            For x = 1 To width Step 1
                Dim Full_panel As New Panel
                Full_panel.BorderStyle = BorderStyle.FixedSingle
                Full_panel.Size = New Point(16, 16)
                Full_panel.Location = New Point(xstart, ystart)
                ' Click paints the cell, MouseEnter paints it only in drag mode, and MouseClick
                ' lets a right click on a cell toggle drag mode, as one on the form does.
                AddHandler Full_panel.Click, AddressOf Panel_click
                AddHandler Full_panel.MouseEnter, AddressOf Panel_MouseEnter
                AddHandler Full_panel.MouseClick, AddressOf Form1_MouseClick
                Me.Controls.Add(Full_panel)
                mylayer._mylist.Add(Full_panel)
                xstart = xstart + 19
            Next
            ystart = ystart + 19
            xstart = 10
        Next
    End Sub

    ''' <summary>
    ''' This maps a block name to its cell color, ignoring case. Unknown names, and no name, give
    ''' the default back color of a cell never painted.
    ''' </summary>
    Function blocka(ByVal text As String)
        text = LCase(text)
        Select Case text
            Case "air"
                Return Color.Transparent
            Case "stone"
                Return Color.LightSlateGray
            Case "grass"
                Return Color.LawnGreen
            Case "dirt"
                Return Color.Brown
            Case "cobble stone"
                Return Color.LightGray
            Case "wood"
                Return Color.SandyBrown
            Case "plant"
                Return Color.ForestGreen
            Case "still water"
                Return Color.DeepSkyBlue
            Case "still lava"
                Return Color.OrangeRed
            Case "sand"
                Return Color.Khaki
            Case "gravel"
                Return Color.IndianRed
            Case "gold ore"
                Return Color.Olive
            Case "iron ore"
                Return Color.Bisque
            Case "coal"
                Return Color.DimGray
            Case "tree"
                Return Color.LimeGreen
            Case "leaves"
                Return Color.GreenYellow
            Case "sponge"
                Return Color.LightYellow
            Case "glass"
                Return Color.LightCyan
            Case "red cloth"
                Return Color.Red
            Case "orange cloth"
                Return Color.Orange
            Case "yellow cloth"
                Return Color.Yellow
            Case "light green cloth"
                Return Color.LightGreen
            Case "green cloth"
                Return Color.Green
            Case "blue green cloth"
                Return Color.BlueViolet
            Case "cyan cloth"
                Return Color.Cyan
            Case "blue cloth"
                Return Color.Blue
            Case "purple cloth"
                Return Color.Purple
            Case "indigo cloth"
                Return Color.Indigo
            Case "violet cloth"
                Return Color.Violet
            Case "magenta cloth"
                Return Color.Magenta
            Case "pink cloth"
                Return Color.Pink
            Case "black cloth"
                Return Color.DarkGray
            Case "gray cloth"
                Return Color.Gray
            Case "white cloth"
                Return Color.White
            Case "yellow flower"
                Return Color.LightGoldenrodYellow
            Case "red flower"
                Return Color.MediumVioletRed
            Case "brown shroom"
                Return Color.RosyBrown
            Case "red shroom"
                Return Color.PaleVioletRed
            Case "gold"
                Return Color.Gold
            Case "iron"
                Return Color.Silver
            Case "double stair"
                Return Color.AntiqueWhite
            Case "stair"
                Return Color.GhostWhite
            Case "brick"
                Return Color.Firebrick
            Case "tnt"
                Return Color.DarkRed
            Case "books"
                Return Color.Tomato
            Case "mossy cobble stone"
                Return Color.DarkOliveGreen
            Case "obsidian"
                Return Color.Black
            Case Else
                ' generate_blocklist leaves cells of this color out of the palette, so a cell
                ' painted with an unknown or empty name is written as a space.
                Return DefaultBackColor
        End Select
    End Function

    ''' <summary>
    ''' This is the reverse of blocka. The unknown result 1 is what generate_blocklist tests as "1".
    ''' </summary>
    Function blockb(ByVal text As Color)
        ' Matching uses Color equality, which also compares a color's name and kind, so only the
        ' named colors blocka returns are recognized. Each name here is the lower-case key blocka
        ' accepts, so a block name survives a round trip through a cell.
        Select Case text
            Case Color.Transparent
                Return "air"
            Case Color.LightSlateGray
                Return "stone"
            Case Color.LawnGreen
                Return "grass"
            Case Color.Brown
                Return "dirt"
            Case Color.LightGray
                Return "cobble stone"
            Case Color.SandyBrown
                Return "wood"
            Case Color.ForestGreen
                Return "plant"
            Case Color.DeepSkyBlue
                Return "still water"
            Case Color.OrangeRed
                Return "still lava"
            Case Color.Khaki
                Return "sand"
            Case Color.IndianRed
                Return "gravel"
            Case Color.Olive
                Return "gold ore"
            Case Color.Bisque
                Return "iron ore"
            Case Color.DimGray
                Return "coal"
            Case Color.LimeGreen
                Return "tree"
            Case Color.GreenYellow
                Return "leaves"
            Case Color.LightYellow
                Return "sponge"
            Case Color.LightCyan
                Return "glass"
            Case Color.Red
                Return "red cloth"
            Case Color.Orange
                Return "orange cloth"
            Case Color.Yellow
                Return "yellow cloth"
            Case Color.LightGreen
                Return "light green cloth"
            Case Color.Green
                Return "green cloth"
            Case Color.BlueViolet
                Return "blue green cloth"
            Case Color.Cyan
                Return "cyan cloth"
            Case Color.Blue
                Return "blue cloth"
            Case Color.Purple
                Return "purple cloth"
            Case Color.Indigo
                Return "indigo cloth"
            Case Color.Violet
                Return "violet cloth"
            Case Color.Magenta
                Return "magenta cloth"
            Case Color.Pink
                Return "pink cloth"
            Case Color.DarkGray
                Return "black cloth"
            Case Color.Gray
                Return "gray cloth"
            Case Color.White
                Return "white cloth"
            Case Color.LightGoldenrodYellow
                Return "yellow flower"
            Case Color.MediumVioletRed
                Return "red flower"
            Case Color.RosyBrown
                Return "brown shroom"
            Case Color.PaleVioletRed
                Return "red shroom"
            Case Color.Gold
                Return "gold"
            Case Color.Silver
                Return "iron"
            Case Color.AntiqueWhite
                Return "double stair"
            Case Color.GhostWhite
                Return "stair"
            Case Color.Firebrick
                Return "brick"
            Case Color.DarkRed
                Return "tnt"
            Case Color.Tomato
                Return "books"
            Case Color.DarkOliveGreen
                Return "mossy cobble stone"
            Case Color.Black
                Return "obsidian"
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' Paints the clicked cell with currentmaterial; the palette is not touched here but is rebuilt
    ''' from the cell colors at save time.
    ''' </summary>
    Private Sub Panel_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim clickedpanel As Panel = CType(sender, Panel)
        clickedpanel.BackColor = blocka(currentmaterial)
        saved = False
    End Sub

    Private Sub ClickToSelectBlockToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClickToSelectBlockToolStripMenuItem.Click
        Selector.Show()
    End Sub

    ''' <summary>
    ''' Offers to save an unsaved design, then removes every layer's panels and starts a
    ''' single-layer grid sized from two prompts. Choosing Cancel, or dismissing the save dialog,
    ''' leaves the current design untouched.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        If Not saved Then

            Dim answer As MsgBoxResult = MsgBox("File not saved. Save now?", MsgBoxStyle.YesNoCancel, "Save File?")
            Select Case answer
                Case MsgBoxResult.Yes
                    If filename = Nothing Then 'hasn't been saved ever so outputs a savedialog
                        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
                        Dim file As FileInfo = New FileInfo(SaveFileDialog1.FileName)
                        ' The full path is kept without its extension, as the Save menu paths do.
                        filename = file.FullName.Substring(0, file.FullName.LastIndexOf("."))
                    End If
                    ' Every layer gets the base name before rendertofile runs, because
                    ' rendertofile builds each layer's file path from _basename.
                    For Each savelayer As Layer In layerlist
                        savelayer._basename = filename
                    Next
                    rendertofile()
                Case MsgBoxResult.No

                Case MsgBoxResult.Cancel
                    Exit Sub
            End Select

        End If
        ' The fresh grid counts as unsaved, so a second New will prompt again.
        saved = False
        filename = Nothing
        For Each oldlayer As Layer In layerlist
            For Each a As Panel In oldlayer._mylist
                Me.Controls.Remove(a)
            Next
        Next
        layerlist.Clear()
        layers = 1
        currentlayer = 1
        Dim mylayer As New Layer
        mylayer._bwidth = InputBox("Width?")
        mylayer._bheight = InputBox("Height?")

        ' The prompt text is converted to the layer's size; a size equal to Nothing, which is zero
        ' for a number, is raised to 1 so the grid has at least one cell.
        If mylayer._bheight = Nothing Then mylayer._bheight = 1
        If mylayer._bwidth = Nothing Then mylayer._bwidth = 1
        mylayer._layernumber = 1
        layerlist.Add(mylayer)
        ' layerlist and currentlayer are set before this call, since Generate_Form adds the panels
        ' to layerlist(currentlayer - 1).
        Generate_Form(mylayer._bwidth, mylayer._bheight)
    End Sub

    ''' <summary>
    ''' In drag mode cells are painted as the pointer passes into them, with no mouse-button check,
    ''' and the design is marked unsaved.
    ''' </summary>
    Private Sub Panel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dragmode Then
            saved = False
            Dim clickedpanel As Panel = CType(sender, Panel)
            clickedpanel.BackColor = blocka(currentmaterial)
        End If

    End Sub

    ''' <summary>
    ''' The menu text names the action the next click will take.
    ''' </summary>
    Private Sub ClickHereToActivateDragmodeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClickHereToActivateDragmodeToolStripMenuItem.Click
        If dragmode Then
            dragmode = False
            ClickHereToActivateDragmodeToolStripMenuItem.Text = "Click here to activate Dragmode"
        Else
            dragmode = True
            ClickHereToActivateDragmodeToolStripMenuItem.Text = "Click here to deactivate Dragmode"
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds a layer's palette from its cells in row-major order of first appearance, leaving
    ''' out transparent, default-colored and unrecognized cells. The digit a block gets on save
    ''' therefore follows where it first appears, not the order in which it was selected. Once nine
    ''' names are listed, any later cell whose block is not among them is turned transparent, which
    ''' drops it from the form as well as from the file.
    ''' </summary>
    Private Sub generate_blocklist(ByVal mylayer As Layer)
        mylayer._colors = 0
        ' Clearing the whole array keeps names from the previous palette from lingering in the new
        ' one.
        Array.Clear(mylayer._blocks, 0, mylayer._blocks.Length)

        For Each panel As Panel In mylayer._mylist
            ' blockb gives lower-case names, the same form this method stores, so this Contains
            ' test compares like with like.
            If Not mylayer._blocks.Contains(blockb(panel.BackColor)) Then
                If Not mylayer._colors = 9 Then
                    If Not panel.BackColor = Color.Transparent Then
                        If Not panel.BackColor = DefaultBackColor Then
                            Dim block As String = blockb(panel.BackColor)
                            If Not block = "1" Then
                                mylayer._colors += 1
                                mylayer._blocks(mylayer._colors) = blockb(panel.BackColor)
                            End If
                        End If
                    End If
                Else
                    If mylayer._colors = 9 Then
                        panel.BackColor = Color.Transparent
                    End If
                End If

            End If

        Next
    End Sub


    ''' <summary>
    ''' Writes each layer, 1 to layers, to its own text file: a "&amp;height,width:" line, one
    ''' "#name" line per palette slot, a "%" line with the count of further layers (first layer of a
    ''' layered design only), then one line per grid row. In a row, each cell is its palette digit,
    ''' or a space for air, unpainted or unlisted cells. For a 4-wide row of stone, air, dirt and
    ''' stone, the palette is 1 stone and 2 dirt, and the row is "1 21". Every layer's _basename
    ''' must be set first, and layerlist must hold at least layers entries.
    ''' </summary>
    Private Sub rendertofile()
        Dim mytextbox As New TextBox
        For n = 1 To layers Step 1
            Dim mylayer As Layer = layerlist.Item(n - 1)
            Dim counter As Integer = 0
            Dim tmp As Integer
            mytextbox.Multiline = True
            ' The header gives height before width, the order renderfile reads them in. Assigning
            ' Text here also discards the previous layer's content, since the text box is reused.
            mytextbox.Text = "&" & mylayer._bheight & "," & mylayer._bwidth & ":" & vbNewLine
            generate_blocklist(mylayer)
            For z = 1 To mylayer._colors Step 1
                mytextbox.Text &= "#" & mylayer._blocks(z) & vbNewLine
            Next
            ' With three layers the first file gets "%2", and renderfile adds one back to get 3.
            If layered = True Then
                If n = 1 Then
                    mytextbox.Text &= "%" & layers - 1 & vbNewLine
                End If
            End If
            For y = 1 To mylayer._bheight
                For x = 1 To mylayer._bwidth

                    Dim litem As Panel = mylayer._mylist(counter)
                    Dim blockcolor As String = blockb(litem.BackColor)
                    For ll = 1 To 9

                        ' The palette entry is lowered to match blockb's lower-case names; if
                        ' several slots matched, the last one would win.
                        If LCase(mylayer._blocks(ll)) = blockcolor Then tmp = ll

                    Next
                    ' tmp stays 0 (Nothing) when no slot matched, and the cell is then written as
                    ' a space; tmp is reset after each cell so that one cell's match cannot carry
                    ' over to the next.
                    If tmp = Nothing Then
                        mytextbox.Text &= " "
                    Else
                        ' Str puts a leading space before a positive number, so Str(3) is " 3" and
                        ' Replace leaves "3".
                        mytextbox.Text &= Str(tmp).Replace(" ", "")
                    End If
                    counter += 1
                    tmp = Nothing
                Next
                mytextbox.Text &= vbNewLine
            Next
            ' Layer 1 goes to the base name itself and layer n to base_n, such as plan.txt,
            ' plan_2.txt and plan_3.txt; renderfile opens the same names.
            If n = 1 Then
                Dim mywriter = New System.IO.StreamWriter(mylayer._basename & ".txt")
                mywriter.Write(mytextbox.Text)
                mywriter.Close()
            Else
                Dim mywriter = New System.IO.StreamWriter(mylayer._basename & "_" & n & ".txt")
                mywriter.Write(mytextbox.Text)
                mywriter.Close()
            End If

        Next
        MsgBox("Saved!")
    End Sub
    ''' <summary>
    ''' Loads the design at filename: it reads filename.txt line by line and, for a layered design,
    ''' moves on to filename_2.txt and onward until layers files are read, adding one Layer per
    ''' file. A "&amp;" line builds that layer's panels, "#" lines collect the palette, a "%" line
    ''' is used only the first time it appears, "-" lines are skipped, and any other line is a grid
    ''' row painted from the palette. The caller must set filename, layered and layers first, as the
    ''' Open handler does.
    ''' </summary>
    Private Sub renderfile()
        If layerlist.Count > 0 Then
            ' Only the current layer's panels are on the form, so only they are removed before the
            ' list is cleared.
            Dim oldlayer As Layer = layerlist.Item(currentlayer - 1)
            For Each a As Panel In oldlayer._mylist
                Me.Controls.Remove(a)
            Next
            oldlayer._mylist.Clear()
            layerlist.Clear()

        End If
        Dim bheight As Integer = 0
        Dim bwidth As Integer = 0
        ' Palette of the layer being read; it is cloned into the layer on each grid row and
        ' cleared when the next file starts.
        Dim blocks(9) As String
        Dim counter As Integer = 0
        Dim colorcount As Integer = 1
        Dim myline As String = ""
        Dim myreader = New System.IO.StreamReader(filename & ".txt")

        Dim mylayer = New Layer

        Dim layercounter As Integer = 1
        mylayer._layernumber = layercounter

        layerlist.Add(mylayer)
        ' currentlayer advances with each new file, so Generate_Form fills the layer being read.
        currentlayer = 1
        ' The form stays disabled until the last file is read. A file that fails to load is shown.
        Me.Enabled = False
        Try
            Do
                If myreader.EndOfStream = False Then
                    myline = myreader.ReadLine()
                Else
                    myreader.Close()
                    ' A single-layer file, or the last file of a layered design, ends the load.
                    If layered Then
                        If Not layercounter = layers Then
                            layercounter += 1
                            myreader = New System.IO.StreamReader(filename & "_" & layercounter & ".txt")

                            mylayer = New Layer
                            mylayer._layernumber = layercounter
                            ' These resets make the new file's palette start at slot 1 and its
                            ' cells at panel 0.
                            colorcount = 1
                            counter = 0
                            For n = 1 To 9
                                blocks(n) = Nothing
                            Next
                            myline = ""
                            layerlist.Add(mylayer)
                            currentlayer += 1
                            Continue Do

                        End If

                    End If
                    ' Every layer's panels were put on the form as it was read; only the first stays.
                    For Each l As Layer In layerlist
                        If Not l Is layerlist(0) Then
                            For Each a As Panel In l._mylist
                                Me.Controls.Remove(a)
                            Next
                        End If
                    Next
                    Me.Enabled = True
                    MsgBox("Loaded!")
                    currentlayer = 1
                    Exit Do


                End If
                If myline.StartsWith("&") Then
                    ' The height lies between "&" and ",", the width between "," and ":". For
                    ' "&12,30:" the height substring starts at 1 with length 2, and the width's
                    ' InStr positions 4 and 7 give Substring(4, 2), so the result is 12 and 30.
                    bheight = CInt((myline.Substring(myline.IndexOf("&") + 1, myline.IndexOf(",") - 1)))
                    bwidth = CInt(myline.Substring(InStr(myline, ","), InStr(myline, ":") - InStr(myline, ",") - 1))
                    mylayer._bheight = bheight
                    mylayer._bwidth = bwidth
                    ' The & line must come before the grid rows, because the panels those rows
                    ' paint are created here.
                    Generate_Form(mylayer._bwidth, mylayer._bheight)
                ElseIf myline.StartsWith("#") Then
                    ' Palette names fill slots in file order starting at 1, so the first # line
                    ' becomes digit 1.
                    blocks(colorcount) = myline.Substring(1, myline.Length - 1)
                    colorcount += 1
                ElseIf myline.StartsWith("%") Then
                    If Not layered Then
                        layered = True
                        currentlayer = 1
                        ' Adding 1 to the string adds numerically, so "%2" gives 3 layers: this
                        ' file plus two more.
                        layers = CInt(myline.Substring(1, (myline.Length - 1)) + 1)
                    Else
                        Continue Do
                    End If

                ElseIf myline.StartsWith("-") Then
                    Continue Do

                Else
                    ' The palette is copied in on each grid row, so # lines must come before the
                    ' rows; _colors is one less than the next free slot.
                    mylayer._blocks = blocks.Clone()
                    mylayer._colors = colorcount - 1


                    ' A row shorter than the layer width makes Substring throw, which ends the
                    ' load through the Catch.
                    For b As Integer = 0 To mylayer._bwidth - 1
                        Dim c As String = myline.Substring(b, 1)
                        ' Removing spaces turns a space into an empty string, which the Else
                        ' branch skips, so such a cell keeps its unpainted color.
                        c = c.Replace(" ", "")
                        Select Case c

                            Case " "

                                mylayer._mylist(counter).BackColor = Color.Transparent
                            Case "S"
                                mylayer._mylist(counter).BackColor = Color.Transparent
                            Case "X"
                                ' X always takes the first palette block.
                                mylayer._mylist(counter).BackColor = blocka(mylayer._blocks(1))


                            Case Else
                                ' A digit selects that palette slot, so "2" paints the color
                                ' blocka gives for slot 2.
                                If Not c = Nothing Then mylayer._mylist(counter).BackColor = blocka(mylayer._blocks(c))

                        End Select

                        ' counter runs on across rows, matching the row-major order of _mylist.
                        counter += 1
                    Next
                End If


            Loop
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The reader is closed and the form re-enabled even after an error.
            myreader.Close()
            Me.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Always asks for a path, keeps it without its extension as the base name for every layer
    ''' file, and writes the files.
    ''' </summary>
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        filename = SaveFileDialog1.FileName
        ' The text up to the last dot is kept, so choosing plan.txt gives plan.
        filename = filename.Substring(0, filename.LastIndexOf("."))
        For Each mylayer As Layer In layerlist
            mylayer._basename = filename
        Next
        rendertofile()
    End Sub

    ''' <summary>
    ''' Asks for a path only while the design has none; either way the base name is copied to every
    ''' layer before writing.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click


        If filename = Nothing Then
            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
            filename = SaveFileDialog1.FileName
            filename = filename.Substring(0, filename.LastIndexOf("."))
            For Each mylayer As Layer In layerlist
                mylayer._basename = filename
            Next
            rendertofile()
        Else
            For Each mylayer As Layer In layerlist
                mylayer._basename = filename
            Next
            rendertofile()
        End If
    End Sub

    ''' <summary>
    ''' Resets the editing state and reads the chosen file, whose extension is dropped so renderfile
    ''' can add .txt and the _n.txt suffixes itself.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        filename = OpenFileDialog1.FileName
        filename = filename.Substring(0, filename.LastIndexOf("."))
        bwidth = 0
        bheight = 0
        mylist = New List(Of Panel)
        currentmaterial = ""
        dragmode = False
        saved = True
        colors = 0
        ReDim blocks(9)
        layered = False
        ' A file without a "%" line holds one layer.
        layers = 1
        renderfile()
        saved = True
    End Sub


    ''' <summary>
    ''' Adds an empty layer, sized from two prompts, after the last one and shows it, hiding the
    ''' current layer's panels. The new layer becomes current with the number layers, and the design
    ''' becomes layered so rendertofile writes the % line.
    ''' </summary>
    Private Sub AddLayerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddLayerToolStripMenuItem.Click
        If layers = 0 Then Exit Sub
        layers += 1
        Dim mylayer As New Layer

        Dim old_layer As Layer = layerlist.Item(currentlayer - 1)

        If Not layered Then layered = True
        mylayer._bwidth = InputBox("New layer width", "Width?")
        mylayer._bheight = InputBox("New layer height", "Height?")
        mylayer._layernumber = layers

        For Each pan As Panel In old_layer._mylist
            Me.Controls.Remove(pan)
        Next
        ' currentlayer and the list entry must both point at the new layer before Generate_Form,
        ' which builds into layerlist(currentlayer - 1); this holds because the list had layers -
        ' 1 entries.
        currentlayer = layers

        layerlist.Add(mylayer)

        Generate_Form(mylayer._bwidth, mylayer._bheight)



    End Sub

    ''' <summary>
    ''' This needs a layer before the current one, since it then shows layer currentlayer - 1; on
    ''' the first layer, or with no design, it does nothing. Afterward each layer number is
    ''' rewritten to its list position plus one.
    ''' </summary>
    Private Sub RemoveLayerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveLayerToolStripMenuItem.Click
        If currentlayer <= 1 Then Exit Sub
        Dim oldlayer1 As Layer = layerlist.Item(currentlayer - 1)
        ' Layer positions are 1-based, so currentlayer - 2 is the list index of the previous
        ' layer.
        Dim newlayer1 As Layer = layerlist.Item(currentlayer - 2)
        For Each p As Panel In oldlayer1._mylist
            Me.Controls.Remove(p)
        Next
        For Each p As Panel In newlayer1._mylist
            Me.Controls.Add(p)
        Next
        layerlist.Remove(layerlist.Item(currentlayer - 1))
        layers -= 1

        currentlayer -= 1

        For Each remaining As Layer In layerlist
            remaining._layernumber = layerlist.IndexOf(remaining) + 1

        Next



    End Sub

    Private Sub LayersToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayersToolStripMenuItem1.Click
        MsgBox("You have " & layers & " layers.")
    End Sub

    ''' <summary>
    ''' Shows the following layer by swapping panel sets; nothing happens on the last layer or when
    ''' there is no design.
    ''' </summary>
    Private Sub NextLayerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextLayerToolStripMenuItem.Click
        If Not currentlayer = layers And Not layers = 0 Then

            Dim oldlayer1 As Layer = layerlist.Item(currentlayer - 1)
            currentlayer += 1
            Dim newlayer1 As Layer = layerlist.Item(currentlayer - 1)
            For Each p As Panel In oldlayer1._mylist
                Me.Controls.Remove(p)
            Next


            For Each p As Panel In newlayer1._mylist
                ' Debugger.Break stops in an attached debugger when a layer's stored number
                ' disagrees with its position, checking the numbering that Remove Layer rewrites.
                If newlayer1._layernumber <> currentlayer Then
                    Debugger.Break()
                End If
                Me.Controls.Add(p)
                ' This BringToFront is called on the form itself, not on the panel.
                BringToFront()
            Next

        End If


    End Sub

    ''' <summary>
    ''' Mirrors the next-layer handler, moving one position back and doing nothing on the first
    ''' layer.
    ''' </summary>
    Private Sub PreviousLayerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviousLayerToolStripMenuItem.Click
        If currentlayer > 1 Then
            Dim oldlayer1 As Layer = layerlist.Item(currentlayer - 1)
            currentlayer -= 1
            Dim newlayer1 As Layer = layerlist.Item(currentlayer - 1)
            For Each p As Panel In oldlayer1._mylist
                Me.Controls.Remove(p)
            Next
            For Each p As Panel In newlayer1._mylist
                If newlayer1._layernumber <> currentlayer Then
                    Debugger.Break()
                End If
                Me.Controls.Add(p)
                BringToFront()
            Next

        End If

    End Sub

    ''' <summary>
    ''' Shows layer 1; the 100 ms Sleep blocks the UI thread between hiding the old panels and
    ''' adding the new ones.
    ''' </summary>
    Private Sub FirstLayerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstLayerToolStripMenuItem.Click
        If layers = 0 Then Exit Sub
        Dim oldlayer1 As Layer = layerlist.Item(currentlayer - 1)
        currentlayer = 1
        Dim newlayer1 As Layer = layerlist.Item(0)
        For Each p As Panel In oldlayer1._mylist
            Me.Controls.Remove(p)
        Next
        Threading.Thread.Sleep(100)
        For Each p As Panel In newlayer1._mylist
            Me.Controls.Add(p)
        Next
    End Sub

    ''' <summary>
    ''' Shows the last layer by the same swap; the layers count is its 1-based position.
    ''' </summary>
    Private Sub LastLayerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LastLayerToolStripMenuItem.Click
        If layers = 0 Then Exit Sub
        Dim oldlayer1 As Layer = layerlist.Item(currentlayer - 1)
        currentlayer = layers

        Dim newlayer1 As Layer = layerlist.Item(currentlayer - 1)
        For Each p As Panel In oldlayer1._mylist
            Me.Controls.Remove(p)
        Next
        For Each p As Panel In newlayer1._mylist
            Me.Controls.Add(p)
        Next
    End Sub

    ''' <summary>
    ''' Cells also route their MouseClick here, so a right click on a cell toggles drag mode as one
    ''' on the form does; the drag menu text is left as it is.
    ''' </summary>
    Private Sub Form1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If e.Button = MouseButtons.Right Then
            If Not dragmode Then
                dragmode = True
            Else
                dragmode = False
            End If
        End If
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Forces the form and its cells to repaint.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Refresh()
    End Sub
End Class
