' Every test shares RT.xml beside the exe, so none runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds Form1 with Start and drives its private handlers by reflection, so the handlers
''' run without a message loop; tests that delete RT.xml first begin from the records the game
''' writes when no file exists.
''' </summary>
Public Class GameTests

    <Fact>
    Sub StartDealsLevel1AndWritesDefaultRecords()
        File.Delete(RecordFile)
        Dim f As Form1 = Start()

        Dim cells As Form1.CellInfo(,) = Field(f, "Cells")
        ' Level 1 deals 3 by 4 cells, 12 in all, so it should hold six pictures, each found in
        ' exactly two cells.
        Assert.Equal(3, cells.GetLength(0))
        Assert.Equal(4, cells.GetLength(1))
        Dim pairs = Game.Pairs(f)
        Assert.Equal(6, pairs.Count)
        Assert.All(pairs.Values, Sub(p) Assert.Equal(2, p.Count))
        ' The highlight starts on the first cell, with curRow and curCol both 0.
        Assert.Equal(0, Field(f, "curRow") + Field(f, "curCol"))
        Assert.Equal("SmartPairs", f.Text)

        Dim records = Game.Records()
        ' The file holds three level tables of ten rows each, and two known entries pin the
        ' content that is written by default.
        For level As Integer = 1 To 3
            Assert.Equal(10, records.Tables("Level" & level).Rows.Count)
        Next
        Assert.Equal("quararo", records.Tables("Level1").Rows(0)("Name"))
        Assert.Equal("00:01:36", records.Tables("Level3").Rows(9)("Time"))
    End Sub

    <Fact>
    Sub DamagedRecordFileIsRebuiltAndAGoodOneKept()
        File.Delete(RecordFile)
        Start()
        Dim good = Game.Records()
        ' A complete file that was edited must survive a restart, so the changed name is read back
        ' unchanged.
        good.Tables("Level2").Rows(0)("Name") = "kept"
        good.WriteXml(RecordFile)
        Start()
        Assert.Equal("kept", Game.Records().Tables("Level2").Rows(0)("Name"))

        Dim missingRow = Game.Records()
        ' Deleting a row leaves nine rows in Level1, and the next Start must bring the count back
        ' to ten.
        missingRow.Tables("Level1").Rows(9).Delete()
        missingRow.WriteXml(RecordFile)
        Start()
        Assert.Equal(10, Game.Records().Tables("Level1").Rows.Count)

        Dim missingTable = Game.Records()
        ' Removing the whole Level3 table must make the next Start restore it with its default
        ' first time.
        missingTable.Tables.Remove("Level3")
        missingTable.WriteXml(RecordFile)
        Start()
        Assert.Equal("00:01:00", Game.Records().Tables("Level3").Rows(0)("Time"))
    End Sub

    <Fact>
    Sub KeysMoveTheHighlightAndWrapAtEveryEdge()
        Dim f As Form1 = Start()
        Dim highlight As Form1.Highlighter = Field(f, "Highlight")

        ' curRow counts across three columns, so Left from 0 wraps to 2 and the highlight's x
        ' becomes 2 × its width; D6 then takes curRow from 2 back to 0.
        Press(f, Keys.Left)
        Assert.Equal(2, Field(f, "curRow"))
        Assert.Equal(2 * highlight.Width, highlight.x)
        Press(f, Keys.D6)
        Assert.Equal(0, Field(f, "curRow"))
        ' curCol counts down four rows, so Up from 0 wraps to 3 and y becomes 3 × the height; D8
        ' then takes curCol from 3 to 0.
        Press(f, Keys.Up)
        Assert.Equal(3, Field(f, "curCol"))
        Assert.Equal(3 * highlight.Height, highlight.y)
        Press(f, Keys.D8)
        Assert.Equal(0, Field(f, "curCol"))
        ' These four presses cancel out in pairs and leave the highlight back on the first cell.
        Press(f, Keys.D4)
        Press(f, Keys.Right)
        Press(f, Keys.D2)
        Press(f, Keys.Down)
        Assert.Equal(0, Field(f, "curRow") + Field(f, "curCol"))
    End Sub

    <Fact>
    Sub TurningTwoCardsSolvesOnlyAPairAndIgnoresInvalidTurns()
        Dim f As Form1 = Start()
        Dim pairs = Game.Pairs(f).Values.ToList()
        Dim cells As Form1.CellInfo(,) = Field(f, "Cells")
        ' a and b are the first cells of two different pictures, so turning both is a miss.
        Dim a = pairs(0)(0), b = pairs(1)(0)

        Turn(f, a.X, a.Y)
        Turn(f, b.X, b.Y)
        Assert.False(cells(a.X, a.Y).Solved Or cells(b.X, b.Y).Solved)
        ' The upper bound of SolvedCover stays 0 while no cell is solved.
        Assert.Equal(0, CType(Field(f, "SolvedCover"), Form1.CheckCover()).GetUpperBound(0))

        Turn(f, a.X, a.Y)
        ' Turning the same cell a second time is ignored, so ClickCount stays at 1.
        Turn(f, a.X, a.Y)
        Assert.Equal(1, Field(f, "ClickCount"))
        Dim cell As Form1.Highlighter = Field(f, "Highlight")
        ' The tap lands one pixel inside the top-left corner of a's partner, which is the second
        ' click of a matching pair.
        Tap(f, pairs(0)(1).X * cell.Width + 1, pairs(0)(1).Y * cell.Height + 1)
        Assert.True(cells(a.X, a.Y).Solved And cells(pairs(0)(1).X, pairs(0)(1).Y).Solved)
        Dim covers As Form1.CheckCover() = Field(f, "SolvedCover")
        ' Two solved cells raise the upper bound from 0 to 2, and the first turned cell sits at
        ' index 1.
        Assert.Equal(2, covers.GetUpperBound(0))
        Assert.Equal(New Drawing.Point(a.X, a.Y), New Drawing.Point(covers(1).row, covers(1).col))

        ' Turning an already solved cell, or tapping beyond the client width, does not count as a
        ' click.
        Turn(f, a.X, a.Y)
        Assert.Equal(0, Field(f, "ClickCount"))
        Tap(f, f.ClientSize.Width + 10, 0)
        Assert.Equal(0, Field(f, "ClickCount"))
    End Sub

    <Fact>
    Sub TurnedPicturesAnimateAndPicture7PlaysBackward()
        Dim f As Form1 = Start()
        ' Index 6 is picture 7, so the board is dealt again until that picture is among the six
        ' pairs.
        Do Until Game.Pairs(f).ContainsKey(6)
            Invoke(f, "LoadLevel")
        Loop
        Dim pairs = Game.Pairs(f)
        Dim seven = pairs(6)(0)
        Dim other = pairs.First(Function(p) p.Key <> 6).Value(0)

        Turn(f, other.X, other.Y)
        Turn(f, seven.X, seven.Y)
        Dim sprites As Form1.AnimBMP() = Field(f, "bmpSprite")
        Invoke(f, "Timer1_Tick", f, EventArgs.Empty)
        Invoke(f, "Timer1_Tick", f, EventArgs.Empty)
        ' bmpSprite keeps the turned cards in turn order; after two ticks the other picture is on
        ' frame 1 while picture 7 is on frame 12, counting down.
        Assert.Equal(1, sprites(0).curFrame)
        Assert.Equal(12, sprites(1).curFrame)
    End Sub

    <Fact>
    Sub OnlyAGameKeyStartsTheClock()
        Dim f As Form1 = Start()
        Press(f, Keys.A)
        ' A key the game does not use leaves the clock stopped, while an arrow key starts it and
        ' the next tick puts the elapsed time in the title.
        Assert.False(Field(f, "GameStart"))
        Press(f, Keys.Down)
        Assert.True(Field(f, "GameStart"))
        Invoke(f, "Timer1_Tick", f, EventArgs.Empty)
        Assert.Matches("^\d\d:\d\d$", f.Text)
    End Sub

    <Fact>
    Sub SolvingRanksTheTimeAndSavesTheNameAtItsRank()
        File.Delete(RecordFile)
        Dim f As Form1 = Start()
        ' With the default Level 1 records, 24 seconds ranks at index 1 and 57 seconds ranks
        ' nowhere, giving -1.
        Assert.Equal(1, f.IsNewRecord(TimeSpan.Parse("00:00:24")))
        Assert.Equal(-1, f.IsNewRecord(TimeSpan.Parse("00:00:57")))

        Solve(f, 30)
        Assert.True(Field(f, "PuzzleSolved"))
        ' A 30 second solve ranks at index 3, between the default times of 28 and 32 seconds.
        Assert.Equal(3, Field(f, "NewRecordIndex"))

        ' The tick is called directly so the test does not wait for the delay before the name box
        ' is enabled.
        Invoke(f, "timer_newRecord_Tick", f, EventArgs.Empty)
        Dim name As TextBox = Part(f, "TextBox1")
        Assert.True(name.Enabled)
        name.Text = "Ann"
        Invoke(f, "TextBox1_KeyDown", name, New KeyEventArgs(Keys.Enter))
        Invoke(f, "TextBox1_LostFocus", name, EventArgs.Empty)
        Dim level1 = Game.Records().Tables("Level1")
        Assert.Equal("00:00:28", level1.Rows(2)("Time"))
        Assert.Equal("Ann", level1.Rows(3)("Name"))
        Assert.Equal("00:00:32", level1.Rows(4)("Time"))
        Assert.Equal("00:00:52", level1.Rows(9)("Time"))
        ' The new name goes in at index 3 and the table still holds ten rows, so one old entry has
        ' dropped off.
        Assert.Equal(10, level1.Rows.Count)
        Assert.True(Field(f, "ShowHighScoreFlag"))

        ' The first Enter only closes the record table, and the second one deals a new game.
        Press(f, Keys.Enter)
        Assert.True(Field(f, "PuzzleSolved"))
        Press(f, Keys.Enter)
        Assert.False(Field(f, "PuzzleSolved"))
        Assert.Equal(6, Game.Pairs(f).Count)
    End Sub

    <Fact>
    Sub ARecordIsSavedOnlyByEnterInTheNameBox()
        File.Delete(RecordFile)
        Dim f As Form1 = Start()
        Solve(f, 30)
        ' A new deal within the delay drops the name prompt.
        Press(f, Keys.Enter)
        ' A new deal before the delay ends stops the timer, so the name box never opens.
        Assert.False(CType(Part(f, "timer_newRecord"), Timer).Enabled)

        Solve(f, 30)
        Invoke(f, "timer_newRecord_Tick", f, EventArgs.Empty)
        Dim name As TextBox = Part(f, "TextBox1")
        name.Text = "Ann"
        ' Another window takes the focus, then another level is picked, while the name is typed.
        Invoke(f, "TextBox1_LostFocus", name, EventArgs.Empty)
        Part(f, "mnuLevel2").PerformClick()
        Invoke(f, "TextBox1_LostFocus", name, EventArgs.Empty)
        Dim records = Game.Records()
        ' Neither a loss of focus nor a level change saves the typed name, so row 3 keeps its
        ' default name in both tables.
        Assert.Equal("quararo", records.Tables("Level1").Rows(3)("Name"))
        Assert.Equal("quararo", records.Tables("Level2").Rows(3)("Name"))
    End Sub

    <Fact>
    Sub EachLevelDealsItsSizeWithEveryPictureTwice()
        Dim f As Form1 = Start()
        For Each level In {New With {.Item = "mnuLevel2", .Rows = 4, .Cols = 4},
                           New With {.Item = "mnuLevel3", .Rows = 4, .Cols = 5},
                           New With {.Item = "mnuLevel1", .Rows = 3, .Cols = 4}}
            ' A finished game changes level without asking.
            SetField(f, "PuzzleSolved", True)
            Part(f, level.Item).PerformClick()
            Dim cells As Form1.CellInfo(,) = Field(f, "Cells")
            Assert.Equal(level.Rows, cells.GetLength(0))
            Assert.Equal(level.Cols, cells.GetLength(1))
            Dim pairs = Game.Pairs(f)
            ' For example, level 3 has 4 × 5 = 20 cells, which gives 10 pictures.
            Assert.Equal(level.Rows * level.Cols / 2, pairs.Count)
            Assert.All(pairs.Values, Sub(p) Assert.Equal(2, p.Count))
        Next
    End Sub

    <Fact>
    Sub RecordTableShowsItsLevelAndTheNextKeyOnlyClosesIt()
        Dim f As Form1 = Start()
        Part(f, "MenuItem4").PerformClick()
        Invoke(f, "DrawGraphicsOff")
        ' The record table's title names its level, here level 2.
        Assert.Equal("Level 2 - Record Time", f.Text)

        ' The first key press only closes the table; it neither moves the highlight nor starts the
        ' clock.
        Press(f, Keys.Right)
        Assert.False(Field(f, "ShowHighScoreFlag"))
        Assert.Equal(0, Field(f, "curRow"))
        Assert.False(Field(f, "GameStart"))
    End Sub

    <Fact>
    Sub AboutShowsItsLogoAndOKClosesIt()
        Dim about As New About
        Dim logo As PictureBox = Part(about, "PictureBox1")
        Assert.Equal(New Drawing.Size(176, 90), logo.Image.Size)
        about.Show()
        Part(about, "MenuItem1").PerformClick()
        ' OK closes the About form and disposes of it.
        Assert.True(about.IsDisposed)
    End Sub

    <Fact>
    Sub ExitClosesAFinishedGameWithoutAsking()
        Dim f As Form1 = Start()
        SetField(f, "PuzzleSolved", True)
        Part(f, "mnuExit").PerformClick()
        ' Because PuzzleSolved is set, Exit disposes of the form without asking first.
        Assert.True(f.IsDisposed)
    End Sub
End Class
