' Runs a pair-matching memory game on a single form. InitializeCellInfo hides a random layout of
' picture pairs in a grid, and HandleClick reveals two cells at a time, driven by keys or the
' mouse. DrawGraphicsOff paints everything into the off-screen bitmap bmpOff, and OnPaint only
' copies that bitmap to the window; Timer1 advances the animation frames, shows the elapsed time
' in the title and repaints. Shared flags (MustRefreshAll, PuzzleSolved, GameStart,
' ShowHighScoreFlag, NewRecord) decide which layers each draw produces. Once every cell is solved,
' the time is ranked against ten-row per-level tables kept in RT.xml beside the executable, and a
' new record is saved after a name is typed.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Data
Imports System.Xml
Imports System.Reflection
''' <summary>
''' The grid uses one coordinate convention throughout: a "row" is the horizontal cell index (x =
''' row * cell width) and a "col" is the vertical one, so Left/Right change curRow and Up/Down
''' change curCol.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub 'New

    ''' <summary>
    ''' Entry point: runs the Windows Forms message loop on a new Form1 until it closes.
    ''' </summary>
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Form1)
    End Sub 'Main

    ''' <summary>
    ''' Per-picture-index flag that InitializeCellInfo uses so each picture index is handed to at
    ''' most one pair.
    ''' </summary>
    Public Class IndexInfo
        Public Value As Integer
        Public Used As Boolean = False
    End Class

    ''' <summary>
    ''' Describes one picture strip: HandleClick builds the resource name from FileMainName plus the
    ''' level letter, and TotalFrames is how many frames are stacked in that strip.
    ''' </summary>
    Public Class GIFInfo
        Public FileMainName As String = ""
        Public TotalFrames As Integer = 0

        Sub New(ByVal fname As String, ByVal tframes As Integer)
            Me.FileMainName = fname
            Me.TotalFrames = tframes
        End Sub
    End Class

    ''' <summary>
    ''' Says along which axis of a strip bitmap the animation frames are laid out; the Width and
    ''' Height properties of AnimBMP divide along that axis.
    ''' </summary>
    Enum AnimOrientation
        Horizontal = 1
        Vertical = 2
    End Enum

    Private Enum LevelType
        Level1 = 1
        Level2 = 2
        Level3 = 3
    End Enum

    ''' <summary>
    ''' An animated strip held as one bitmap: curFrame picks the slice that is drawn, x and y are
    ''' its pixel position, and Row and Col are the grid cell it belongs to.
    ''' </summary>
    Public Class AnimBMP
        Public Tframes As Integer = 1
        Public x As Integer = 0
        Public y As Integer = 0
        Public prevx As Integer = 0
        Public prevy As Integer = 0
        Public Moved As Boolean = False
        Public TimerInterval As Integer = 1000
        Public curFrame As Integer = 0
        Public bmp As Bitmap
        Public Refresh As Boolean = False
        Public Orientation As AnimOrientation
        Public GIFName As String
        Public Row As Integer = 0
        Public Col As Integer = 0
        Public prevRow As Integer = 0
        Public PrevCol As Integer = 0

        ''' <summary>
        ''' Loads the strip from an embedded resource by its full manifest name. curFrame starts at
        ''' tf, one past the last frame index, and Timer1_Tick brings it back into range on its
        ''' first advance (to 0, or to tf - 1 for the strip that counts down).
        ''' </summary>
        Sub New(ByVal BMPName As String, ByVal tf As Integer, ByVal orient As AnimOrientation)
            Dim a As System.Reflection.Assembly
            a = System.Reflection.Assembly.GetExecutingAssembly()
            bmp = New Bitmap(a.GetManifestResourceStream(BMPName))
            Me.GIFName = BMPName
            Me.Orientation = orient
            Me.Tframes = tf
            Me.curFrame = tf
        End Sub
        ''' <summary>
        ''' Frame width: the full bitmap width for vertical strips, and the width divided by Tframes
        ''' for horizontal ones. The result is untyped and the division is floating point, so
        ''' callers wrap it in CInt.
        ''' </summary>
        Public Property Width()
            Get
                If Me.Orientation = AnimOrientation.Vertical Then
                    Return bmp.Width
                Else
                    Return bmp.Width / Tframes
                End If
            End Get
            Set(ByVal Value)
                Width = Value
            End Set
        End Property
        ''' <summary>
        ''' Frame height, the mirror of Width: for a vertical strip 40 wide and 160 tall with
        ''' Tframes = 4, each frame is 40 by 40, and frame 3 starts at source y = 120.
        ''' </summary>
        Public Property Height()
            Get
                If Me.Orientation = AnimOrientation.Vertical Then
                    Return bmp.Height / Tframes
                Else
                    Return bmp.Height
                End If
            End Get
            Set(ByVal Value)
                Height = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Grid size for the current level; the 3 by 4 defaults match Level1, and LoadLevel resets both
    ''' values on every load.
    ''' </summary>
    Private Class MyLevel
        Public level As LevelType
        Public RowMax As Integer = 3
        Public ColMax As Integer = 4
        Sub New(ByVal l As LevelType)
            Me.level = l
        End Sub
    End Class
    ''' <summary>
    ''' The cell cursor. Its Width and Height are also the cell size used by every grid-to-pixel
    ''' calculation. While Refresh is True, DrawGraphicsOff skips drawing the outline.
    ''' </summary>
    Public Class Highlighter
        Public x As Integer = 0
        Public y As Integer = 0
        Public Width As Integer = 0
        Public Height As Integer = 0
        Public highlightColor As Color = Color.Salmon
        Public Refresh As Boolean = False
    End Class
    ''' <summary>
    ''' State of one grid cell: gif_Index is the picture index shared with its partner cell,
    ''' Occupied is used only while the layout is built, and Solved is set once the pair is matched.
    ''' </summary>
    Public Class CellInfo
        Public gif_Index As Integer
        Public Solved As Boolean = False
        Public Visible As Boolean = False
        Public Occupied As Boolean = False
    End Class
    ''' <summary>
    ''' Record for one matched cell: pixel position, grid cell, and bmpIndex, which picks that
    ''' picture's slice from the bmp_all strip.
    ''' </summary>
    Public Class CheckCover
        Public x As Integer = 0
        Public y As Integer = 0
        Public row As Integer = 0
        Public col As Integer = 0
        Public bmpIndex As Integer = 0
    End Class

    ''' <summary>
    ''' Drawing surface over bmpOff; it is created in AssignGIFs, so it always matches the client
    ''' size at the last level load.
    ''' </summary>
    Private gfx_off As Graphics
    Private bmpOff As Bitmap
    Private bmpBack As Bitmap
    ''' <summary>
    ''' Holds exactly two slots, the two currently revealed cells; ClickCount (0 or 1) says which
    ''' slot the next reveal fills.
    ''' </summary>
    Private bmpSprite() As AnimBMP
    Private IsLoaded As Boolean = False
    Private MustRefreshAll As Boolean = True
    Private ActiveSprite As Integer = 0
    Private Highlight As New Highlighter
    Private CurLevel As New MyLevel(LevelType.Level1)
    Private GIF_File() As GIFInfo
    Private rand As New Random
    Private Const Max_GIFS As Integer = 15
    Private curRow As Integer = 0
    Private curCol As Integer = 0
    Private prevRow As Integer = 0
    Private prevCol As Integer = 0
    ''' <summary>
    ''' Indexed (row, col) with the horizontal index first, sized RowMax by ColMax by
    ''' InitializeCellInfo.
    ''' </summary>
    Private Cells(0, 0) As CellInfo
    Private Level_Loaded As Boolean = False
    Private ClickCount As Integer = 0
    ''' <summary>
    ''' Slot 0 is a placeholder created by LoadLevel; real entries start at 1 and are appended two
    ''' at a time per matched pair.
    ''' </summary>
    Private SolvedCover() As CheckCover
    Private BGCover(0, 0) As CheckCover
    Private bmp_checked As Bitmap
    Private bmp_unknown As Bitmap
    Private bmp_solved As AnimBMP
    Private bmp_newrecord As AnimBMP
    Private bmp_all As AnimBMP
    Private RefreshChecked As Boolean = False
    Private PuzzleSolved As Boolean = False
    Private Restart As Boolean = False
    ''' <summary>
    ''' Holds tables Level1 to Level3, each with ten rows of Name and Time (text in hh:mm:ss form),
    ''' kept in ascending time order.
    ''' </summary>
    Private RecordTimes As New DataSet("Record Time")
    Private TimeStart As Date = Nothing
    Private TimeEnd As Date
    Private GameStart As Boolean = False
    ''' <summary>
    ''' Elapsed play time, recomputed from Now minus TimeStart on each Timer1 tick while the game
    ''' runs.
    ''' </summary>
    Private TimeSolved As TimeSpan
    Private NewRecord As Boolean = False
    ''' <summary>
    ''' Rank (0 to 9) returned by IsNewRecord for the finished game; TextBox1_LostFocus inserts the
    ''' record at this row.
    ''' </summary>
    Private NewRecordIndex As Integer
    Private ShowHighScoreFlag As Boolean = False
    ''' <summary>
    ''' Level number (1 to 3) whose record table ShowHighScore draws while ShowHighScoreFlag is set.
    ''' </summary>
    Private ShowLevel As Integer = 1
    Private Matched As Boolean = False
    Private SoundOff As Boolean = False

    ''' <summary>
    ''' Left empty so the window is not cleared before OnPaint copies bmpOff over the whole client
    ''' area, which would otherwise show a flash between the two.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    ''' <summary>
    ''' Only copies the finished off-screen image; all real drawing happens earlier in
    ''' DrawGraphicsOff.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.DrawImage(bmpOff, 0, 0, Me.ClientRectangle, GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' Draws the layers in a fixed order, each painting over the last: unknown cell backs, the two
    ''' revealed sprites, the covers of matched cells, the cursor outline, then one overlay (record
    ''' table, name prompt or finished box). The grid layers are drawn only while MustRefreshAll is
    ''' set, and each overlay clears it so later ticks leave the overlay in place. With On Error
    ''' Resume Next, a failing statement is skipped and drawing carries on.
    ''' </summary>
    Private Sub DrawGraphicsOff()
        On Error Resume Next
        Dim i, j As Integer
        Dim pos As Point
        Dim attr As ImageAttributes
        Dim rect As Rectangle
        Dim k As Integer
        Dim spriteAttr As ImageAttributes
        Dim offX, offY As Integer
        Dim spritePos As Point
        Dim spriteRect As Rectangle
        Dim n As Integer
        Dim coverX, coverY, coverW, coverH As Integer
        Dim coverAttr As ImageAttributes
        Dim coverPos As Point
        Dim coverRect, allRect As Rectangle
        Dim highlightRect As Rectangle
        Dim recBox As Rectangle
        Dim recAttr As ImageAttributes
        Dim recText As String
        Dim recPos As Point
        Dim recRect As Rectangle
        Dim recSize As Size
        Dim doneBox As Rectangle
        Dim lineHeight As Integer
        Dim doneAttr As ImageAttributes
        Dim doneText As String
        Dim donePos As Point
        Dim doneRect As Rectangle
        Dim doneSize As Size

        ' IsLoaded also gates Form1_Resize and Form1_GotFocus.
        If Not IsLoaded Then IsLoaded = True

        ' Paints the unknown-card image over every unsolved cell. The Magenta colour key makes
        ' magenta pixels transparent, and solved cells are left for the cover layer below.
        If MustRefreshAll Then
            For i = 0 To CurLevel.RowMax - 1
                For j = 0 To CurLevel.ColMax - 1
                    If Not Cells(i, j).Solved Then
                        pos = GetHighlightPos(i, j)
                        rect = New Rectangle(pos.X, pos.Y, Highlight.Width, Highlight.Height)
                        attr = New ImageAttributes
                        attr.SetColorKey(Color.Magenta, Color.Magenta)
                        gfx_off.DrawImage(bmp_unknown, rect, 0, 0, bmp_unknown.Width, bmp_unknown.Height, GraphicsUnit.Pixel, attr)
                    End If
                Next
            Next
        End If

        ' For each revealed sprite on an unsolved cell, the cell interior (inset 1 px) is first
        ' filled white, then the current frame is drawn over it.
        If MustRefreshAll Then
            spriteAttr = New ImageAttributes
            For k = 0 To bmpSprite.GetUpperBound(0)
                If Not Cells(bmpSprite(k).Row, bmpSprite(k).Col).Solved Then
                    spriteAttr.SetColorKey(Color.Magenta, Color.Magenta)
                    offY = 0
                    offX = 0
                    ' When a sprite is almost as large as the cell, its first 2 px are trimmed in
                    ' both source and destination so the frame does not cover the outline. For
                    ' example, in a 66 px wide cell a 66 px sprite gets offX = 2 and draws 64 px,
                    ' starting at source x = 2.
                    If bmpSprite(k).Width >= Highlight.Width - 1 Then
                        offX = 2
                    Else
                        offX = 0
                    End If
                    If bmpSprite(k).Height >= Highlight.Height - 1 Then
                        offY = 2
                    Else
                        offY = 0
                    End If
                    spritePos = GetHighlightPos(bmpSprite(k).Row, bmpSprite(k).Col)
                    spriteRect = New Rectangle(spritePos.X + 1, spritePos.Y + 1, Highlight.Width - 2, Highlight.Height - 2)
                    gfx_off.FillRectangle(New SolidBrush(Color.White), spriteRect)
                    spriteRect = New Rectangle(bmpSprite(k).x + offX, bmpSprite(k).y + offY, CInt(bmpSprite(k).Width - offX), CInt(bmpSprite(k).Height - offY))
                    ' The source y of Height * curFrame + offY selects the frame within the
                    ' vertical strip; for example, frame 2 of a 50 px high strip with offY = 2
                    ' starts at y = 102.
                    gfx_off.DrawImage(bmpSprite(k).bmp, spriteRect, offX, CInt(bmpSprite(k).Height * bmpSprite(k).curFrame + offY), _
                                      CInt(bmpSprite(k).Width - offX), CInt(bmpSprite(k).Height - offY), GraphicsUnit.Pixel, spriteAttr)
                    If bmpSprite(k).Moved Then
                        bmpSprite(k).Moved = False
                    End If
                    If bmpSprite(k).Refresh Then
                        bmpSprite(k).Refresh = False
                    End If
                End If
            Next
        End If

        ' Redraws a matched cell's cover only where something may have painted over it: the cell
        ' the cursor left, the cell it is on, the first sprite's cell, or all of them when
        ' RefreshChecked is set. Each cover is the checked frame, a white interior inset 3 px, and
        ' the picture slice from bmp_all centred in the cell.
        If MustRefreshAll Then
            For n = 1 To SolvedCover.GetUpperBound(0)
                If (SolvedCover(n).row = prevRow And SolvedCover(n).col = prevCol) _
                    Or (SolvedCover(n).row = curRow And SolvedCover(n).col = curCol) _
                    Or (bmpSprite(0).Row = SolvedCover(n).row And bmpSprite(0).Col = SolvedCover(n).col) _
                    Or RefreshChecked Then
                    coverAttr = New ImageAttributes
                    coverAttr.SetColorKey(Color.Magenta, Color.Magenta)
                    coverX = SolvedCover(n).x
                    coverY = SolvedCover(n).y
                    coverW = Highlight.Width
                    coverH = Highlight.Height
                    coverRect = New Rectangle(coverX, coverY, coverW, coverH)
                    gfx_off.DrawImage(bmp_checked, coverRect, 0, 0, bmp_checked.Width, bmp_checked.Height, GraphicsUnit.Pixel, coverAttr)
                    coverRect = New Rectangle(coverX + 3, coverY + 3, coverW - 6, coverH - 6)
                    gfx_off.FillRectangle(New SolidBrush(Color.White), coverRect)
                    coverPos = GetHighlightPos(SolvedCover(n).row, SolvedCover(n).col)
                    ' Centres the slice in the cell: a 66 by 100 cell with a 40 by 40 slice gives
                    ' offsets of 13 and 30.
                    allRect = New Rectangle(CInt(coverPos.X + (Highlight.Width - bmp_all.Width) / 2), _
                                            CInt(coverPos.Y + (Highlight.Height - bmp_all.Height) / 2), _
                                            CInt(bmp_all.Width), CInt(bmp_all.Height))
                    gfx_off.DrawImage(bmp_all.bmp, allRect, 0, CInt(SolvedCover(n).bmpIndex * bmp_all.Height), _
                                      CInt(bmp_all.Width), CInt(bmp_all.Height), GraphicsUnit.Pixel, coverAttr)
                End If
            Next
            ' Cleared here so later ticks only redraw the covers next to the cursor, until the
            ' next key press sets it again.
            RefreshChecked = False
        End If

        If Not PuzzleSolved And Not Highlight.Refresh Then
            ' The outline is 1 px smaller than the cell so its right and bottom edges stay inside
            ' the cell. It is not drawn after solving, or while Highlight.Refresh is set.
            highlightRect = New Rectangle(Highlight.x, Highlight.y, Highlight.Width - 1, Highlight.Height - 1)
            gfx_off.DrawRectangle(New Pen(Highlight.highlightColor), highlightRect)
        End If

        ' The record table takes priority over the finished and prompt boxes. The title is set
        ' only when it differs, and MustRefreshAll is cleared so that later ticks do not repaint
        ' the grid over the table.
        If ShowHighScoreFlag Then
            If Me.Text <> "Level " & ShowLevel & " - Record Time" Then
                Me.Text = "Level " & ShowLevel & " - Record Time"
            End If
            ShowHighScore(ShowLevel)
            MustRefreshAll = False
        Else
            If PuzzleSolved Then
                ' Stops Timer1_Tick from writing the running clock into the title.
                GameStart = False
                ' The name prompt appears only while TextBox1 has focus, which happens once
                ' timer_newRecord has fired getNewRecordName. The 120 by 130 box is centred, for
                ' example at (40, 45) in a 200 by 220 client area.
                If NewRecord And TextBox1.Focused Then
                    recSize = New Size(120, 130)
                    recBox = New Rectangle(CInt((Me.ClientSize.Width - recSize.Width) / 2), CInt((Me.ClientSize.Height - recSize.Height) / 2), _
                                           recSize.Width, recSize.Height)
                    gfx_off.FillRectangle(New SolidBrush(Color.White), recBox)
                    gfx_off.DrawRectangle(New Pen(Color.Black), recBox)
                    recAttr = New ImageAttributes
                    recAttr.SetColorKey(Color.Magenta, Color.Magenta)
                    recRect = New Rectangle(CInt(recBox.X + (recBox.Width - bmp_newrecord.Width) / 2), _
                                            CInt(recBox.Y + recBox.Height - bmp_newrecord.Height), _
                                            CInt(bmp_newrecord.Width), CInt(bmp_newrecord.Height))
                    gfx_off.DrawImage(bmp_newrecord.bmp, recRect, 0, CInt(bmp_newrecord.curFrame * bmp_newrecord.Height), _
                                      CInt(bmp_newrecord.Width), CInt(bmp_newrecord.Height), GraphicsUnit.Pixel, recAttr)
                    recText = "New record time!"
                    recPos = New Point(CInt(recBox.X + (recBox.Width - gfx_off.MeasureString(recText, Me.Font).Width) / 2), recBox.Y + 10)
                    gfx_off.DrawString(recText, Me.Font, New SolidBrush(Color.DarkBlue), recPos.X, recPos.Y)
                    recText = "Name: "
                    ' Moves the real TextBox1 to just right of the measured "Name: " label, so the
                    ' typed text lines up with the painted prompt; it is moved only when the
                    ' position changes.
                    If TextBox1.Left <> recPos.X + gfx_off.MeasureString(recText, Me.Font).Width + 2 Then
                        TextBox1.Left = CInt(recPos.X + gfx_off.MeasureString(recText, Me.Font).Width + 2)
                    End If
                    recPos = New Point(recPos.X, CInt(recBox.Y + gfx_off.MeasureString(recText, Me.Font).Height))
                    If TextBox1.Top <> recPos.Y + 10 Then
                        TextBox1.Top = recPos.Y + 10
                    End If
                    gfx_off.DrawString(recText, Me.Font, New SolidBrush(Color.SeaGreen), recPos.X, recPos.Y + 12)
                    MustRefreshAll = False
                Else
                    ' Otherwise shows the finished box. The title is reset first because the
                    ' running clock was written into it.
                    If Me.Text <> "SmartPairs" Then
                        Me.Text = "SmartPairs"
                    End If
                    doneSize = New Size(120, 130)
                    doneBox = New Rectangle(CInt((Me.ClientSize.Width - doneSize.Width) / 2), CInt((Me.ClientSize.Height - doneSize.Height) / 2), _
                                            doneSize.Width, doneSize.Height)
                    gfx_off.FillRectangle(New SolidBrush(Color.White), doneBox)
                    gfx_off.DrawRectangle(New Pen(Color.Black), doneBox)
                    doneAttr = New ImageAttributes
                    doneAttr.SetColorKey(Color.Magenta, Color.Magenta)
                    doneRect = New Rectangle(CInt((Me.ClientSize.Width - bmp_solved.Width) / 2), _
                                             CInt(doneBox.Y + (doneSize.Height - bmp_solved.Height)), _
                                             CInt(bmp_solved.Width), CInt(bmp_solved.Height))
                    gfx_off.DrawImage(bmp_solved.bmp, doneRect, 0, CInt(bmp_solved.curFrame * bmp_solved.Height), _
                                      CInt(bmp_solved.Width), CInt(bmp_solved.Height), GraphicsUnit.Pixel, doneAttr)
                    doneText = "Done!"
                    donePos = New Point(CInt(doneBox.X + (doneBox.Width - gfx_off.MeasureString(doneText, Me.Font).Width) / 2), doneBox.Y + 10)
                    gfx_off.DrawString(doneText, Me.Font, New SolidBrush(Color.DarkBlue), donePos.X, donePos.Y)
                    lineHeight = CInt(gfx_off.MeasureString(doneText, Me.Font).Height)
                    ' Shows only the Minutes and Seconds parts, so a time of 1 h 2 m 5 s is shown
                    ' as 02:05.
                    doneText = "Time = " & Format(TimeSolved.Minutes, "00") & ":" & Format(TimeSolved.Seconds, "00")
                    donePos = New Point(CInt(doneBox.X + (doneBox.Width - gfx_off.MeasureString(doneText, Me.Font).Width) / 2), doneBox.Y + lineHeight + 10)
                    gfx_off.DrawString(doneText, Me.Font, New SolidBrush(Color.SeaGreen), donePos.X, donePos.Y)
                    MustRefreshAll = False
                End If
            Else
                ' Before the first move of a game, keeps the plain title in place of any clock
                ' text.
                If Not (Me.Text = "SmartPairs") And Not GameStart Then
                    Me.Text = "SmartPairs"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the ten rows of table "Level" &amp; level, each as rank, name and mm:ss, in a white
    ''' box centred on the client. Level must be 1 to 3, because any other value leaves lvl at 0 and
    ''' no such table exists. Rows alternate dark green and dark blue by even and odd index.
    ''' </summary>
    Private Sub ShowHighScore(ByVal level As Integer)
        Dim fnt As New Font("Nina", 8.25!, FontStyle.Regular)
        ' The box width is the measured width of a sample time string, plus 80 px for the rank and
        ' name columns, plus a 20 px margin.
        Dim boxWidth As Integer = CInt(80 + gfx_off.MeasureString("   :  00:00", fnt).Width + 20)
        Dim topMargin As Single = 18
        Dim lineCount As Single = 10
        Dim i As Integer
        Dim lvl As Integer
        Dim txt As String
        Dim boxRect As Rectangle
        Dim boxSize As Size
        Dim clr As Color
        Dim offX, offY As Integer
        Dim num As Integer
        Dim textSize As SizeF = gfx_off.MeasureString("   :  00:00", fnt)

        boxSize = New Size(boxWidth, CInt(topMargin + lineCount * textSize.Height + 10))
        boxRect = New Rectangle(CInt((Me.ClientSize.Width - boxSize.Width) / 2), CInt((Me.ClientSize.Height - boxSize.Height) / 2), _
                                boxSize.Width, boxSize.Height)
        gfx_off.FillRectangle(New SolidBrush(Color.White), boxRect)
        gfx_off.DrawRectangle(New Pen(Color.Black), boxRect)

        Select Case level
            Case 1 : lvl = 1
            Case 2 : lvl = 2
            Case 3 : lvl = 3
        End Select

        txt = ""
        For i = 0 To 9
            If i Mod 2 = 0 Then
                clr = Color.DarkGreen
            Else
                clr = Color.DarkBlue
            End If
            offX = CInt((boxSize.Width - (80 + textSize.Width)) / 2)
            offY = CInt((boxSize.Height - (topMargin + lineCount * textSize.Height)) / 2)
            num = i + 1
            txt = num.ToString() & ")  "
            ' Rows are spaced by the height of "Ag" plus 1 px, so row i sits i line steps below
            ' the top margin.
            gfx_off.DrawString(txt, fnt, New SolidBrush(clr), offX + boxRect.X, _
                               offY + 5 + boxRect.Y + i * (gfx_off.MeasureString("Ag", fnt).Height + 1))

            txt = CStr(RecordTimes.Tables("Level" & lvl).Rows(i).Item("Name"))
            ' A blank or all-space name is shown as "anonymous"; longer names are cut to 13
            ' characters so they do not run into the time column.
            If txt.Trim(" "c) = "" Then
                txt = "anonymous"
            Else
                txt = Mid(txt, 1, 13)
            End If
            gfx_off.DrawString(txt, fnt, New SolidBrush(clr), offX + boxRect.X + 20, _
                               offY + 5 + boxRect.Y + i * (gfx_off.MeasureString("Ag", fnt).Height + 1))

            txt = CStr(RecordTimes.Tables("Level" & lvl).Rows(i).Item("Time"))
            ' The stored time is hh:mm:ss, so Mid from position 4 for 5 characters keeps mm:ss;
            ' for example, "00:01:04" becomes "01:04".
            txt = "   :  " & Mid(txt, 4, 5)
            gfx_off.DrawString(txt, fnt, New SolidBrush(clr), offX + boxRect.X + 80, _
                               offY + 5 + boxRect.Y + i * (gfx_off.MeasureString("Ag", fnt).Height + 1))
        Next
    End Sub

    ''' <summary>
    ''' Cell size is the client size split evenly across the grid; for example, Level3 (4 by 5) in a
    ''' 200 by 220 client area gives 50 by 44 cells. It resets the cursor to pixel (0, 0), so
    ''' callers put it back with UpdateHighlightPos.
    ''' </summary>
    Private Sub DefineHighlighter()
        Highlight.x = 0
        Highlight.y = 0
        Highlight.Width = CInt(Me.ClientSize.Width / CurLevel.RowMax)
        Highlight.Height = CInt(Me.ClientSize.Height / CurLevel.ColMax)
    End Sub

    ''' <summary>
    ''' Shows the About dialog modally before anything loads. The order matters: the record tables
    ''' and the picture table come first, LoadLevel builds the grid and sprites, and only then can
    ''' ResizeScreen position them.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim frmAbout As New About
        Dim maxFullScreen As Size

        frmAbout.ShowDialog()
        frmAbout.Dispose()

        Me.WindowState = FormWindowState.Maximized
        maxFullScreen = New Size(352, 400)
        TextBox1.SelectionLength = 0
        GetRecordTimes()
        GetGIF_Info()
        LoadLevel()

        ResizeScreen()

        ' The form starts maximised, then drops back to a normal window if the maximised client
        ' area is larger than 352 by 400.
        If Me.ClientSize.Width > maxFullScreen.Width Or Me.ClientSize.Height > maxFullScreen.Height Then
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    ''' <summary>
    ''' After loading, every resize snaps the window back to 200 by 250 and then recomputes the
    ''' layout for that size.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim winSize As Size
        On Error Resume Next

        If Not IsLoaded Then Exit Sub
        winSize = New Size(200, 250)
        Me.Width = winSize.Width
        Me.Height = winSize.Height

        ResizeScreen()

    End Sub
    ''' <summary>
    ''' Recomputes everything that depends on cell size: the cell size itself, the cursor pixel
    ''' position, each cover's position (from slot 1 on), and both sprites' centred positions from
    ''' their Row and Col. It then forces a full redraw. It needs LoadLevel to have built bmpSprite
    ''' and SolvedCover first.
    ''' </summary>
    Private Sub ResizeScreen()
        Dim i As Integer
        Dim pos As Point

        DefineHighlighter()

        UpdateHighlightPos(Me.curRow, Me.curCol)

        For i = 1 To Me.SolvedCover.GetUpperBound(0)
            pos = GetHighlightPos(Me.SolvedCover(i).row, Me.SolvedCover(i).col)
            Me.SolvedCover(i).x = pos.X
            Me.SolvedCover(i).y = pos.Y
        Next i
        Me.GetNewPos(Me.bmpSprite(0))
        Me.bmpSprite(0).prevx = Me.bmpSprite(0).x
        Me.bmpSprite(0).prevy = Me.bmpSprite(0).y

        Me.GetNewPos(Me.bmpSprite(1))
        Me.bmpSprite(1).prevx = Me.bmpSprite(1).x
        Me.bmpSprite(1).prevy = Me.bmpSprite(1).y

        MustRefreshAll = True

        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Asks for confirmation only while a game is unfinished; after solving, it closes at once.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Dim ans As MsgBoxResult
        If Not Me.PuzzleSolved Then
            ans = MsgBox("Do you want to abandon current game in progress?", _
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPairs")
            If ans = MsgBoxResult.No Then Exit Sub
        End If
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Draws first and advances frames afterwards, so each tick shows the frame chosen on the
    ''' previous tick. Refresh at the end makes OnPaint copy the new image to the window.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        bmpSprite(0).Refresh = True
        bmpSprite(1).Refresh = True

        DrawGraphicsOff()

        ' The strip named "7" plays backwards, wrapping from frame 0 to Tframes - 1; every other
        ' strip counts up and wraps to 0, for example 3 to 4 to 0 when Tframes is 4.
        If bmpSprite(0).GIFName = "7" Then
            bmpSprite(0).curFrame -= 1
            If bmpSprite(0).curFrame < 0 Then bmpSprite(0).curFrame = bmpSprite(0).Tframes - 1
        Else
            bmpSprite(0).curFrame += 1
        End If
        If bmpSprite(1).GIFName = "7" Then
            bmpSprite(1).curFrame -= 1
            If bmpSprite(1).curFrame < 0 Then bmpSprite(1).curFrame = bmpSprite(1).Tframes - 1
        Else
            bmpSprite(1).curFrame += 1
        End If

        If bmpSprite(0).curFrame > bmpSprite(0).Tframes - 1 Then bmpSprite(0).curFrame = 0
        If bmpSprite(1).curFrame > bmpSprite(1).Tframes - 1 Then bmpSprite(1).curFrame = 0

        ' The finished and new-record animations advance only once the puzzle is solved.
        If PuzzleSolved Then
            Me.bmp_solved.curFrame += 1
            Me.bmp_newrecord.curFrame += 1
            If bmp_solved.curFrame > bmp_solved.Tframes - 1 Then bmp_solved.curFrame = 0
            If bmp_newrecord.curFrame > bmp_newrecord.Tframes - 1 Then bmp_newrecord.curFrame = 0
        End If
        If Not PuzzleSolved Then
            ' The clock text replaces the title each tick, unless the record table is showing its
            ' own title.
            If GameStart Then
                TimeEnd = Now
                TimeSolved = TimeEnd.Subtract(TimeStart)
                If ShowHighScoreFlag = False Then
                    Me.Text = Format(TimeSolved.Minutes, "00") & ":" & Format(TimeSolved.Seconds, "00")
                End If
            End If
        End If

        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Resumes the animation and the cursor blink and forces a full redraw. Because elapsed time is
    ''' Now minus TimeStart, the time spent while unfocused is still counted.
    ''' </summary>
    Private Sub Form1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        If IsLoaded Then
            Timer1.Enabled = True
            Timer4.Enabled = True
            MustRefreshAll = True
            DrawGraphicsOff()
        End If
    End Sub
    ''' <summary>
    ''' Pauses the animation, the blink and the title clock while the form is unfocused; the game
    ''' time itself keeps running.
    ''' </summary>
    Private Sub Form1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        Timer1.Enabled = False
        Timer4.Enabled = False
    End Sub
    ''' <summary>
    ''' Arrow keys, or digits 4, 6, 2 and 8, move the cursor with wraparound; Enter or 5 reveals the
    ''' cell. The first accepted key starts the clock. RefreshChecked is set before any early exit,
    ''' so even an ignored key makes the next draw repaint every cover.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        RefreshChecked = True
        If PuzzleSolved Then
            ' Enter and the "5" key are the only keys that act once the puzzle is solved.
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.D5 Then
                MustRefreshAll = True
            Else
                Exit Sub
            End If
        End If

        ' While the record table is showing, any key only dismisses it.
        If Me.ShowHighScoreFlag = True Then
            Me.ShowHighScoreFlag = False
            Me.MustRefreshAll = True
            RefreshChecked = True
            Exit Sub
        End If

        ' Keys outside this set are ignored; accepted keys start a full redraw.
        If e.KeyCode = Keys.Left Or _
            e.KeyCode = Keys.Right Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Or _
            e.KeyCode = Keys.D2 Or e.KeyCode = Keys.D8 Or e.KeyCode = Keys.D4 Or _
            e.KeyCode = Keys.D6 Or e.KeyCode = Keys.D5 Or e.KeyCode = Keys.Enter Then
            Highlight.Refresh = True
            MustRefreshAll = True
            If Not GameStart Then
                GameStart = True
                TimeStart = Now()
            End If
        Else
            Exit Sub
        End If

        Select Case e.KeyCode
            ' Left wraps from the first column to the last; for example, curRow 0 in a 3-wide grid
            ' becomes 2. The red colour lasts until the next Timer4 tick turns it back to Salmon.
            Case Keys.Left, Keys.D4
                prevRow = curRow
                prevCol = curCol
                curRow = prevRow - 1
                If curRow < 0 Then curRow = CurLevel.RowMax - 1
                Highlight.highlightColor = Color.Red
            Case Keys.Right, Keys.D6
                prevRow = curRow
                prevCol = curCol
                curRow = prevRow + 1
                If curRow > CurLevel.RowMax - 1 Then curRow = 0
                Highlight.highlightColor = Color.Red
            ' Digit 2 moves up and digit 8 moves down, because curCol grows downwards.
            Case Keys.Up, Keys.D2
                prevRow = curRow
                prevCol = curCol
                curCol = prevCol - 1
                If curCol < 0 Then curCol = CurLevel.ColMax - 1
                Highlight.highlightColor = Color.Red
            Case Keys.Down, Keys.D8
                prevRow = curRow
                prevCol = curCol
                curCol = prevCol + 1
                If curCol > CurLevel.ColMax - 1 Then curCol = 0
                Highlight.highlightColor = Color.Red
            Case Keys.Enter, Keys.D5
                HandleClick()
        End Select

        Highlight.Refresh = True
        UpdateHighlightPos(Me.curRow, Me.curCol)
        Highlight.Refresh = False

        ' Called after every accepted key, so a second reveal that completes the grid ends the
        ' game at once.
        CheckIfSolved()

    End Sub

    ''' <summary>
    ''' Parks the box 500 px off-screen to the left until DrawGraphicsOff moves it into the prompt.
    ''' It then focuses the box, and that focus is what makes the prompt appear.
    ''' </summary>
    Public Sub getNewRecordName()
        TextBox1.Left = -500
        TextBox1.Text = ""
        TextBox1.Visible = True
        TextBox1.Enabled = True
        TextBox1.SelectAll()
        TextBox1.Focus()
    End Sub
    ''' <summary>
    ''' Ends the game once the solved count equals the cell count. The time ranked is TimeSolved as
    ''' last computed by Timer1_Tick. A new record starts timer_newRecord, whose tick opens the name
    ''' box.
    ''' </summary>
    Public Sub CheckIfSolved()
        Dim n As Integer = Me.NumSolved()

        If n = CurLevel.RowMax * CurLevel.ColMax Then
            GameStart = False

            TimeEnd = Now

            PuzzleSolved = True
            Me.NewRecordIndex = Me.IsNewRecord(Me.TimeSolved)
            If Me.NewRecordIndex <> -1 Then
                Me.NewRecord = True
                Me.timer_newRecord.Enabled = True
            End If
            Me.Text = "SmartPairs"

            UpdateHighlightPos(Me.curRow, Me.curCol)

            DrawGraphicsOff()

        End If
    End Sub

    ''' <summary>
    ''' Reveals the cursor cell into the next sprite slot, and on the second reveal of a pair
    ''' compares the two. Matching pictures are appended to SolvedCover and their cells marked
    ''' solved. ClickCount alternates 0 and 1.
    ''' </summary>
    Private Sub HandleClick()
        Dim FileName As String
        Dim pos As Point
        Dim char_name As Char
        Dim gif_index As Integer
        Dim totalframes As Integer
        Dim i As Integer

        ' A click while the table is showing only dismisses it; a click after solving starts a new
        ' game at the same level.
        If ShowHighScoreFlag = True Then
            Me.ShowHighScoreFlag = False
            Me.MustRefreshAll = True
            Me.RefreshChecked = True
            Exit Sub
        End If

        If PuzzleSolved Then
            LoadLevel()
            DrawGraphicsOff()
            Exit Sub
        End If

        ' On the second reveal, the cell already held in a slot or any solved cell is ignored, so
        ' one cell cannot be paired with itself. On a first reveal only solved cells are refused.
        If ((bmpSprite(0).Row = curRow And bmpSprite(0).Col = curCol) And ClickCount <> 0) _
            Or ((bmpSprite(1).Row = curRow And bmpSprite(1).Col = curCol) And ClickCount <> 0) _
            Or Cells(curRow, curCol).Solved Then Exit Sub


        Select Case CurLevel.level
            Case LevelType.Level1 : char_name = "a"c
            Case LevelType.Level2 : char_name = "b"c
            Case LevelType.Level3 : char_name = "c"c
        End Select

        gif_index = Cells(curRow, curCol).gif_Index
        FileName = Me.GIF_File(gif_index).FileMainName
        totalframes = Me.GIF_File(gif_index).TotalFrames

        ' Starting a new pair blanks slot 1 and moves it off the grid (row 9999), so the previous
        ' pair's second picture disappears and no cell test can match it.
        If ClickCount = 0 Then
            bmpSprite(1).bmp.Dispose()
            bmpSprite(1) = Nothing
            bmpSprite(1) = New AnimBMP("SmartPairs.blank.GIF", 10, AnimOrientation.Vertical)
            bmpSprite(1).GIFName = "blank"
            bmpSprite(1).Row = 9999
            bmpSprite(1).Col = 9999
        End If

        ' The old bitmap is disposed before its slot is replaced.
        bmpSprite(ClickCount).bmp.Dispose()
        bmpSprite(ClickCount) = Nothing
        ' The resource name is the base name plus the level letter; for example, picture index 4
        ' at Level2 gives base "5" and letter "b", so "…5b.jpg".
        bmpSprite(ClickCount) = New AnimBMP("SmartPairs." & FileName & char_name & ".jpg", _
                                            totalframes, AnimOrientation.Vertical)
        bmpSprite(ClickCount).x = Me.Highlight.x + (Me.Highlight.Width - bmpSprite(ClickCount).Width) / 2
        bmpSprite(ClickCount).y = Me.Highlight.y + (Me.Highlight.Height - bmpSprite(ClickCount).Height) / 2
        bmpSprite(ClickCount).GIFName = FileName
        bmpSprite(ClickCount).Row = curRow
        bmpSprite(ClickCount).Col = curCol

        If ClickCount = 1 Then
            ' Base names differ for every picture index, so equal names (ignoring case) mean the
            ' two cells hold the same picture.
            If bmpSprite(0).GIFName.ToLower = bmpSprite(1).GIFName.ToLower Then
                i = SolvedCover.GetUpperBound(0)
                ' Grows the array by two and fills the new slots from i + 1, keeping placeholder
                ' slot 0 untouched.
                ReDim Preserve SolvedCover(i + 2)

                pos = GetHighlightPos(bmpSprite(0).Row, bmpSprite(0).Col)
                SolvedCover(i + 1) = New CheckCover
                SolvedCover(i + 1).x = pos.X
                SolvedCover(i + 1).y = pos.Y
                SolvedCover(i + 1).row = bmpSprite(0).Row
                SolvedCover(i + 1).col = bmpSprite(0).Col
                Cells(bmpSprite(0).Row, bmpSprite(0).Col).Solved = True
                SolvedCover(i + 1).bmpIndex = Cells(bmpSprite(0).Row, bmpSprite(0).Col).gif_Index

                pos = GetHighlightPos(bmpSprite(1).Row, bmpSprite(1).Col)
                SolvedCover(i + 2) = New CheckCover
                SolvedCover(i + 2).x = pos.X
                SolvedCover(i + 2).y = pos.Y
                SolvedCover(i + 2).row = bmpSprite(1).Row
                SolvedCover(i + 2).col = bmpSprite(1).Col
                Cells(bmpSprite(1).Row, bmpSprite(1).Col).Solved = True
                SolvedCover(i + 2).bmpIndex = Cells(bmpSprite(1).Row, bmpSprite(1).Col).gif_Index

                Matched = True
                SoundOff = True

            Else

                Matched = False
                SoundOff = True
            End If
        End If

        ClickCount += 1
        If ClickCount = 2 Then ClickCount = 0

    End Sub
    ''' <summary>
    ''' Counts solved cells over the full grid; the loops are 1-based and subtract 1 when indexing.
    ''' </summary>
    Private Function NumSolved() As Integer
        Dim i, j, n As Integer
        n = 0
        For i = 1 To CurLevel.RowMax
            For j = 1 To CurLevel.ColMax
                If Cells(i - 1, j - 1).Solved Then n += 1
            Next
        Next
        Return n
    End Function
    ''' <summary>
    ''' Top-left pixel of a cell; for example, (2, 1) with 66 by 55 cells is (132, 55).
    ''' </summary>
    Private Function GetHighlightPos(ByVal r As Integer, ByVal c As Integer) As Point
        Return New Point(r * Highlight.Width, c * Highlight.Height)
    End Function
    Private Sub UpdateHighlightPos(ByVal r As Integer, ByVal c As Integer)
        Highlight.x = r * Highlight.Width
        Highlight.y = c * Highlight.Height
    End Sub
    ''' <summary>
    ''' Centres the sprite frame in its cell. The division is floating point, and assigning it to
    ''' the Integer fields rounds it.
    ''' </summary>
    Private Sub GetNewPos(ByVal sprite As AnimBMP)
        sprite.x = sprite.Row * Highlight.Width + (Highlight.Width - sprite.Width) / 2
        sprite.y = sprite.Col * Highlight.Height + (Highlight.Height - sprite.Height) / 2
    End Sub
    ''' <summary>
    ''' Each level item confirms abandoning an unfinished game, switches the level, rebuilds it and
    ''' draws it at once.
    ''' </summary>
    Private Sub Level1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLevel1.Click
        Dim ans As MsgBoxResult
        If Not Me.PuzzleSolved Then
            ans = MsgBox("Do you want to abandon current game in progress?", _
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPairs")
            If ans = MsgBoxResult.No Then Exit Sub
        End If
        CurLevel.level = LevelType.Level1
        LoadLevel()

        DrawGraphicsOff()
    End Sub
    Private Sub Level2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuLevel2.Click
        Dim ans As MsgBoxResult
        If Not Me.PuzzleSolved Then
            ans = MsgBox("Do you want to abandon current game in progress?", _
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPairs")
            If ans = MsgBoxResult.No Then Exit Sub
        End If
        CurLevel.level = LevelType.Level2
        LoadLevel()

        DrawGraphicsOff()
    End Sub
    Private Sub Level3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuLevel3.Click
        Dim ans As MsgBoxResult
        If Not Me.PuzzleSolved Then
            ans = MsgBox("Do you want to abandon current game in progress?", _
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPairs")
            If ans = MsgBoxResult.No Then Exit Sub
        End If
        CurLevel.level = LevelType.Level3
        LoadLevel()

        DrawGraphicsOff()
    End Sub

    ''' <summary>
    ''' Blinks the cursor between Salmon and a light pink by comparing RGB only. Any other colour,
    ''' such as the red set by a key move, becomes Salmon on the next tick.
    ''' </summary>
    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        If Highlight.highlightColor.R = Color.Salmon.R _
            And Highlight.highlightColor.G = Color.Salmon.G _
            And Highlight.highlightColor.B = Color.Salmon.B Then
            Highlight.highlightColor = Color.FromArgb(255, 200, 200)
        Else
            Highlight.highlightColor = Color.Salmon
        End If
    End Sub

    ''' <summary>
    ''' Starts the clock on any press before solving, even one outside the grid. A press inside the
    ''' grid moves the cursor there, draws, and then acts like Enter on that cell.
    ''' </summary>
    Private Sub Form1_MouseDown(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim row, col As Integer

        If Not PuzzleSolved Then
            If Not GameStart Then
                GameStart = True
                TimeStart = Now()
            End If
        End If

        row = RowOfX(e.X)
        col = ColOfY(e.Y)
        ' Outside the grid RowOfX or ColOfY returns -1, and the press is otherwise ignored.
        If row = -1 Or col = -1 Then Exit Sub

        prevRow = curRow
        prevCol = curCol

        curRow = row
        curCol = col

        Highlight.Refresh = True

        UpdateHighlightPos(Me.curRow, Me.curCol)

        DrawGraphicsOff()

        Highlight.Refresh = False

        HandleClick()

        ' After solving, HandleClick has already reloaded the level, so the cursor update and the
        ' check are skipped.
        If Not PuzzleSolved Then
            Highlight.Refresh = True
            UpdateHighlightPos(Me.curRow, Me.curCol)
            Highlight.Refresh = False

            CheckIfSolved()
        End If
    End Sub
#Region "Load Game"
    ''' <summary>
    ''' Rebuilds the game for CurLevel.level: 3 by 4 (6 pairs), 4 by 4 (8 pairs) or 4 by 5 (10
    ''' pairs), all within the 15 available pictures. IsLoaded is False during the rebuild so that
    ''' Resize and GotFocus do nothing meanwhile. DefineHighlighter must run before AssignGIFs,
    ''' which centres the sprites using the cell size.
    ''' </summary>
    Private Sub LoadLevel()
        Dim i, j As Integer
        Dim suffix As String

        IsLoaded = False
        Select Case CurLevel.level
            Case LevelType.Level1
                CurLevel.RowMax = 3
                CurLevel.ColMax = 4
            Case LevelType.Level2
                CurLevel.RowMax = 4
                CurLevel.ColMax = 4
            Case LevelType.Level3
                CurLevel.RowMax = 4
                CurLevel.ColMax = 5
        End Select
        curRow = 0
        curCol = 0
        ClickCount = 0
        ' Resets the covers to the single placeholder slot that every loop over SolvedCover skips.
        ReDim SolvedCover(0)
        SolvedCover(0) = New CheckCover
        ReDim BGCover(CurLevel.RowMax, CurLevel.ColMax)

        For i = 0 To CurLevel.RowMax - 1
            For j = 0 To CurLevel.ColMax - 1
                BGCover(i, j) = New CheckCover
            Next
        Next

        Select Case CurLevel.level
            Case LevelType.Level1 : suffix = "a"
            Case LevelType.Level2 : suffix = "b"
            Case LevelType.Level3 : suffix = "c"
        End Select
        ' Strip of all 15 pictures for this level; a cover picks its slice by picture index.
        bmp_all = New AnimBMP("SmartPairs.all_mono_" & suffix & ".jpg", Max_GIFS, AnimOrientation.Vertical)

        ' Drops an unsaved record and its pending prompt before the name box is hidden, so losing
        ' focus saves nothing.
        NewRecord = False
        timer_newRecord.Enabled = False
        TextBox1.Enabled = False
        TextBox1.Visible = False
        Me.Focus()

        InitializeCellInfo()
        DefineHighlighter()
        AssignGIFs()

        ' The clock stays stopped until the first move or click sets GameStart and TimeStart.
        PuzzleSolved = False
        GameStart = False
        Timer1.Enabled = True
        Timer4.Enabled = True
        TimeStart = Nothing
        IsLoaded = True
        ShowHighScoreFlag = False
        Me.Text = "SmartPairs"
        MustRefreshAll = True
    End Sub

    ''' <summary>
    ''' Fills the grid with pairs. It picks a random picture index not yet used, then puts it into
    ''' two random empty cells, retrying random cells until empty ones are found. This repeats until
    ''' every cell is filled. The cell count must be even and at most twice Max_GIFS, or the loops
    ''' can never finish. All three levels (12, 16 and 20 cells) meet this.
    ''' </summary>
    Private Sub InitializeCellInfo()
        Dim i, j As Integer
        Dim gifIdx As Integer
        Dim used(Max_GIFS - 1) As IndexInfo
        Dim count As Integer = 0
        Dim firstPos, secondPos As Point
        Dim placed As Boolean
        Dim row, col As Integer

        Cells.Initialize()
        ReDim Cells(CurLevel.RowMax - 1, CurLevel.ColMax - 1)

        For gifIdx = 0 To Max_GIFS - 1
            used(gifIdx) = New IndexInfo
            used(gifIdx).Used = False
        Next

        For i = 0 To CurLevel.RowMax - 1
            For j = 0 To CurLevel.ColMax - 1
                Cells(i, j) = New CellInfo
                Cells(i, j).Occupied = False
                Cells(i, j).Solved = False
                Cells(i, j).Visible = False
            Next
        Next

        Do
            gifIdx = rand.Next(0, Max_GIFS)
            If Not used(gifIdx).Used Then
                firstPos = New Point(0, 0)
                secondPos = New Point(0, 0)

                placed = False
                Do While Not placed
                    row = rand.Next(0, CurLevel.RowMax)
                    col = rand.Next(0, CurLevel.ColMax)
                    If Not Cells(row, col).Occupied Then
                        Cells(row, col).gif_Index = gifIdx
                        Cells(row, col).Occupied = True
                        Cells(row, col).Solved = False
                        Cells(row, col).Visible = False
                        count += 1
                        firstPos.X = row
                        firstPos.Y = col
                        placed = True
                    End If
                Loop

                placed = False
                Do While Not placed
                    row = rand.Next(0, CurLevel.RowMax)
                    col = rand.Next(0, CurLevel.ColMax)
                    If Not Cells(row, col).Occupied Then
                        Cells(row, col).gif_Index = gifIdx
                        Cells(row, col).Occupied = True
                        Cells(row, col).Solved = False
                        Cells(row, col).Visible = False
                        count += 1
                        secondPos.X = row
                        secondPos.Y = col
                        placed = True
                    End If
                Loop

                used(gifIdx).Used = True
            End If
        Loop While count < CurLevel.RowMax * CurLevel.ColMax

        Level_Loaded = True
    End Sub

    ''' <summary>
    ''' Maps a pixel x to its horizontal cell index by scanning; for example, with 66 px cells x =
    ''' 140 gives 2 (132 &lt;= 140 &lt; 198). A value at or beyond RowMax cells, or below 0, gives
    ''' -1.
    ''' </summary>
    Private Function RowOfX(ByVal x As Integer) As Integer
        Dim i As Integer
        For i = 0 To CurLevel.RowMax - 1
            If i * Highlight.Width <= x And x < (i + 1) * Highlight.Width Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Vertical counterpart of RowOfX, using the cell height and ColMax.
    ''' </summary>
    Private Function ColOfY(ByVal y As Integer) As Integer
        Dim i As Integer
        For i = 0 To CurLevel.ColMax - 1
            If i * Highlight.Height <= y And y < (i + 1) * Highlight.Height Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Fixed picture table: base resource name and frame count per index. Each count must equal the
    ''' frames stacked in the strip, because AnimBMP divides the strip height by it; for example, 4
    ''' frames in a 240 px strip gives 60 px frames.
    ''' </summary>
    Private Sub GetGIF_Info()
        ReDim GIF_File(Max_GIFS - 1)
        GIF_File(0) = New GIFInfo("1", 19)
        GIF_File(1) = New GIFInfo("2", 8)
        GIF_File(2) = New GIFInfo("3", 8)
        GIF_File(3) = New GIFInfo("4", 8)
        GIF_File(4) = New GIFInfo("5", 24)
        GIF_File(5) = New GIFInfo("6", 9)
        GIF_File(6) = New GIFInfo("7", 14)
        GIF_File(7) = New GIFInfo("8", 4)
        GIF_File(8) = New GIFInfo("9", 8)
        GIF_File(9) = New GIFInfo("10", 16)
        GIF_File(10) = New GIFInfo("11", 11)
        GIF_File(11) = New GIFInfo("12", 7)
        GIF_File(12) = New GIFInfo("13", 11)
        GIF_File(13) = New GIFInfo("14", 6)
        GIF_File(14) = New GIFInfo("15", 9)
    End Sub

    ''' <summary>
    ''' Creates bmpOff at the current client size with gfx_off drawing into it, loads the static
    ''' images, and puts blank sprites in both slots. Slot 0 starts at cell (0, 0) and slot 1 one
    ''' cell right and down, but both get off-grid Row/Col values so that no cell test matches them.
    ''' </summary>
    Private Sub AssignGIFs()
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim suffix As Char
        Dim total As Integer

        Me.bmpOff = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
        bmp_checked = New Bitmap(asm.GetManifestResourceStream("SmartPairs.bmp_checked_mono.jpg"))
        bmp_unknown = New Bitmap(asm.GetManifestResourceStream("SmartPairs.bmp_unknown_blue_small.jpg"))
        gfx_off = Graphics.FromImage(bmpOff)
        bmpBack = New Bitmap(asm.GetManifestResourceStream("SmartPairs.bg.jpg"))
        bmp_solved = New AnimBMP("SmartPairs.solved_anim.jpg", 8, AnimOrientation.Vertical)
        bmp_newrecord = New AnimBMP("SmartPairs.newrecord.jpg", 4, AnimOrientation.Vertical)

        total = CurLevel.RowMax * CurLevel.ColMax
        ReDim bmpSprite(1)

        Select Case CurLevel.level
            Case LevelType.Level1 : suffix = "a"c
            Case LevelType.Level2 : suffix = "b"c
            Case LevelType.Level3 : suffix = "c"c
        End Select

        bmpSprite(0) = New AnimBMP("SmartPairs.blank.GIF", 10, AnimOrientation.Vertical)
        bmpSprite(1) = New AnimBMP("SmartPairs.blank.GIF", 10, AnimOrientation.Vertical)

        bmpSprite(0).x = (Highlight.Width - bmpSprite(0).Width) / 2
        bmpSprite(0).y = (Highlight.Height - bmpSprite(0).Height) / 2
        bmpSprite(0).prevx = bmpSprite(0).x
        bmpSprite(0).prevy = bmpSprite(0).y
        bmpSprite(0).Row = 999
        bmpSprite(0).Col = 999

        bmpSprite(1).x = (Highlight.Width - bmpSprite(1).Width) / 2 + Highlight.Width
        bmpSprite(1).y = (Highlight.Height - bmpSprite(1).Height) / 2 + Highlight.Height
        bmpSprite(1).prevx = bmpSprite(1).x
        bmpSprite(1).prevy = bmpSprite(1).y
        bmpSprite(1).Row = 9999
        bmpSprite(1).Col = 9999
    End Sub
#End Region

#Region "Event"
    ''' <summary>
    ''' Loads RT.xml from the executable's directory, then reads rows 0 to 9 of each level table.
    ''' Any missing table or row, a failed parse, or a missing file leads to InitializeRecordTime,
    ''' which rewrites the file with default records.
    ''' </summary>
    Public Sub GetRecordTimes()
        Dim directory, datapath As String
        Dim stream1 As FileStream
        Dim j As Integer
        directory = System.IO.Path.GetDirectoryName([Assembly].GetExecutingAssembly.GetModules()(0).FullyQualifiedName)
        datapath = directory & "\RT.xml"

        Try
            If File.Exists(datapath) = True Then
                ' Opened read-only with sharing allowed; the stream is handed to
                ' InitializeRecordTime so it can close it before deleting the file.
                stream1 = New FileStream(datapath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim reader As XmlTextReader = New XmlTextReader(stream1)
                Me.RecordTimes.Clear()
                Me.RecordTimes.Tables.Clear()

                Me.RecordTimes.ReadXml(reader)
                reader.Close()

                For j = 1 To 3
                    Try
                        For i As Integer = 0 To 9
                            Dim rw As DataRow
                            rw = Me.RecordTimes.Tables("Level" & j.ToString).Rows(i)
                        Next
                    Catch ex As Exception
                        InitializeRecordTime(stream1)
                    End Try
                Next
                stream1.Close()
            Else
                InitializeRecordTime(stream1)
            End If
        Catch ex As Exception
            InitializeRecordTime(stream1)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Inserts the typed name and TimeSolved at row index and shifts the rows below down by one,
    ''' dropping the old last row. For example, index 2 moves rows 2 to 8 into 3 to 9. It then saves
    ''' all tables to RT.xml.
    ''' </summary>
    Public Sub InsertNewRecord(ByVal index As Integer)
        Dim i, level As Integer
        Select Case Me.CurLevel.level
            Case LevelType.Level1 : level = 1
            Case LevelType.Level2 : level = 2
            Case LevelType.Level3 : level = 3
        End Select
        Dim name1, time1, name2, time2, path, directory As String
        name1 = Me.RecordTimes.Tables("Level" & level.ToString).Rows(index).Item("Name")
        time1 = Me.RecordTimes.Tables("Level" & level.ToString).Rows(index).Item("Time")
        Me.RecordTimes.Tables("Level" & level.ToString).Rows(index).Item("Name") = Me.TextBox1.Text
        ' The column holds text, so the TimeSpan is stored in its hh:mm:ss form, with any
        ' fractional seconds after it; the readers use only the first eight characters or parse
        ' the whole value.
        Me.RecordTimes.Tables("Level" & level.ToString).Rows(index).Item("Time") = Me.TimeSolved

        For i = index + 1 To 9
            name2 = Me.RecordTimes.Tables("Level" & level.ToString).Rows(i).Item("Name")
            time2 = Me.RecordTimes.Tables("Level" & level.ToString).Rows(i).Item("Time")
            Me.RecordTimes.Tables("Level" & level.ToString).Rows(i).Item("Name") = name1
            Me.RecordTimes.Tables("Level" & level.ToString).Rows(i).Item("Time") = time1
            name1 = name2
            time1 = time2
        Next i

        directory = System.IO.Path.GetDirectoryName([Assembly].GetExecutingAssembly.GetModules()(0).FullyQualifiedName)
        path = directory & "\RT.xml"
        Me.RecordTimes.AcceptChanges()
        Me.RecordTimes.WriteXml(path)


    End Sub
    ''' <summary>
    ''' Returns the first row whose stored time is not faster than ts, so a tie ranks ahead of the
    ''' existing entry, or -1 if ts is slower than all ten. For example, with 20, 24, 28 … seconds,
    ''' a time of 25 s gives index 2. The table must be in ascending order.
    ''' </summary>
    Public Function IsNewRecord(ByVal ts As TimeSpan) As Integer
        Dim i As Integer
        Dim ts2 As New TimeSpan
        Dim RecordIndex As Integer = -1

        For i = 0 To 9
            ts2 = TimeSpan.Parse(Me.RecordTimes.Tables("Level" & Me.CurLevel.level).Rows(i).Item("Time"))
            If ts.TotalSeconds <= ts2.TotalSeconds Then
                RecordIndex = i
                Exit For
            End If
        Next
        Return RecordIndex
    End Function

    ''' <summary>
    ''' Replaces RT.xml with defaults: it closes the passed stream, deletes and recreates the file,
    ''' and builds the three tables with ten ascending rows each. The new stream only creates the
    ''' empty file and is closed before WriteXml opens the same path.
    ''' </summary>
    Public Sub InitializeRecordTime(ByVal f As FileStream)
        Dim directory, datapath As String
        Dim stream1 As FileStream

        directory = System.IO.Path.GetDirectoryName([Assembly].GetExecutingAssembly.GetModules()(0).FullyQualifiedName)
        datapath = directory & "\RT.xml"
        If File.Exists(datapath) = True Or f IsNot Nothing Then
            If f IsNot Nothing Then f.Close()
            File.Delete(datapath)
            stream1 = File.Open(datapath, FileMode.CreateNew)
        Else
            stream1 = File.Open(datapath, FileMode.CreateNew)
        End If

        Dim j As Integer
        ' Drops what ReadXml loaded from a damaged file before the defaults are added.
        Me.RecordTimes.Tables.Clear()
        For j = 1 To 3
            Dim myTable As New DataTable("Level" & j.ToString)

            ' Create two columns, Name and Time.
            Dim myColumn1 As New DataColumn("Name")
            myTable.Columns.Add(myColumn1)
            Dim myColumn2 As New DataColumn("Time")
            myTable.Columns.Add(myColumn2)
            Dim i As Integer
            Dim dr As DataRow

            For i = 0 To 9
                dr = myTable.NewRow()
                dr("Name") = "quararo"
                Dim t1, t2 As Integer
                Select Case j
                    Case 1 : t1 = 20 : t2 = 0
                    Case 2 : t1 = 23 : t2 = 0
                    Case 3 : t1 = 0 : t2 = 1
                End Select
                ' Times step by 4 s from a base: Level1 runs 00:00:20 to 00:00:56, Level2 00:00:23
                ' to 00:00:59, and Level3 00:01:00 to 00:01:36. The seconds must stay under 60 for
                ' TimeSpan.Parse in IsNewRecord to accept them.
                dr("Time") = "00:0" + t2.ToString + ":" + Format(t1 + i * 4, "00")
                myTable.Rows.Add(dr)
            Next i
            Me.RecordTimes.Tables.Add(myTable)
            stream1.Close()
        Next j

        Me.RecordTimes.AcceptChanges()
        Me.RecordTimes.WriteXml(datapath)
    End Sub
#End Region

#Region "TextBox Events"
    ''' <summary>
    ''' Enter ends name entry. Disabling the box and moving focus to the form sets up the save in
    ''' TextBox1_LostFocus, and ShowLevel is set to the current level so that the updated table is
    ''' shown next.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown

        If e.KeyCode = Keys.Enter Then
            Me.TextBox1.Enabled = False
            Me.TextBox1.Visible = False
            Me.Focus()
            Me.ShowLevel = CurLevel.level

            Me.ShowHighScoreFlag = True
        End If
    End Sub

#End Region
    ''' <summary>
    ''' One-shot delay: after the first tick it opens the name box, switches itself off and asks for
    ''' a full redraw.
    ''' </summary>
    Private Sub timer_newRecord_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timer_newRecord.Tick
        getNewRecordName()
        Me.timer_newRecord.Enabled = False
        Me.MustRefreshAll = True

    End Sub

#Region "MenuItem Events"
    ''' <summary>
    ''' Each of these three items picks a level table to show; the table appears on the next
    ''' DrawGraphicsOff, normally at the next Timer1 tick.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MenuItem3.Click
        ShowLevel = 1
        Me.ShowHighScoreFlag = True
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MenuItem4.Click
        ShowLevel = 2
        Me.ShowHighScoreFlag = True
    End Sub
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MenuItem5.Click
        ShowLevel = 3
        Me.ShowHighScoreFlag = True
    End Sub

#End Region

    ''' <summary>
    ''' Form1_LostFocus stops Timer1 when the box takes focus, so this turns it back on to keep the
    ''' prompt animated and repainted.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        Me.Timer1.Enabled = True
    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        ' Losing focus after Enter is what saves the entry. TextBox1_KeyDown disables the box and
        ' moves focus to the form, so the new record is inserted with the typed name at that
        ' moment. Another window taking focus meanwhile saves nothing. NewRecordIndex must still
        ' hold the index from CheckIfSolved.
        If Me.NewRecord And Not Me.TextBox1.Enabled Then InsertNewRecord(Me.NewRecordIndex)
        ' Makes the next draw repaint the grid, which covers the area where the prompt was drawn.
        Me.MustRefreshAll = True
    End Sub

    ''' <summary>
    ''' Shows the same About dialog as at startup, modally, and disposes it afterwards.
    ''' </summary>
    Private Sub MenuItem6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        Dim frmAbout As New About
        frmAbout.ShowDialog()
        frmAbout.Dispose()
    End Sub
End Class
