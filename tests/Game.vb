''' <summary>
''' Drives Form1 through its own handlers, reaching its private members by reflection.
''' </summary>
Module Game
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' RT.xml, which the game keeps beside SmartPairs.exe.
    ''' </summary>
    Public ReadOnly RecordFile As String = Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "RT.xml")

    ''' <summary>
    ''' Form1_Load's steps, all but the About dialog that it shows first.
    ''' </summary>
    Function Start() As Form1
        Dim f As New Form1
        f.GetRecordTimes()
        Invoke(f, "GetGIF_Info")
        Invoke(f, "LoadLevel")
        Invoke(f, "ResizeScreen")
        Return f
    End Function

    Function Invoke(ByVal f As Form1, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(name, Members).Invoke(f, args)
    End Function

    Function Field(ByVal f As Form1, ByVal name As String) As Object
        Return GetType(Form1).GetField(name, Members).GetValue(f)
    End Function

    Sub SetField(ByVal f As Form1, ByVal name As String, ByVal value As Object)
        GetType(Form1).GetField(name, Members).SetValue(f, value)
    End Sub

    ''' <summary>
    ''' A menu item or control that the designer declares WithEvents.
    ''' </summary>
    Function Part(ByVal f As Form, ByVal name As String) As Object
        Return f.GetType().GetProperty(name, Members).GetValue(f, Nothing)
    End Function

    Sub Press(ByVal f As Form1, ByVal key As Keys)
        Invoke(f, "Form1_KeyDown", f, New KeyEventArgs(key))
    End Sub

    Sub Tap(ByVal f As Form1, ByVal x As Integer, ByVal y As Integer)
        Invoke(f, "Form1_MouseDown", f, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ''' <summary>
    ''' Moves the highlight with the arrow keys to the cell, then turns it with Enter.
    ''' </summary>
    Sub Turn(ByVal f As Form1, ByVal row As Integer, ByVal col As Integer)
        Do Until Field(f, "curRow") = row
            Press(f, Keys.Right)
        Loop
        Do Until Field(f, "curCol") = col
            Press(f, Keys.Down)
        Loop
        Press(f, Keys.Enter)
    End Sub

    ''' <summary>
    ''' Starts the clock the given seconds ago, then turns every pair.
    ''' </summary>
    Sub Solve(ByVal f As Form1, ByVal seconds As Integer)
        Press(f, Keys.Enter)
        SetField(f, "TimeStart", Now.AddSeconds(-seconds))
        Invoke(f, "Timer1_Tick", f, EventArgs.Empty)
        For Each pair In Pairs(f).Values
            Turn(f, pair(0).X, pair(0).Y)
            Turn(f, pair(1).X, pair(1).Y)
        Next
    End Sub

    ''' <summary>
    ''' The cells of each picture, keyed by the picture's index.
    ''' </summary>
    Function Pairs(ByVal f As Form1) As Dictionary(Of Integer, List(Of Drawing.Point))
        Dim cells As Form1.CellInfo(,) = Field(f, "Cells")
        Dim found As New Dictionary(Of Integer, List(Of Drawing.Point))
        For row As Integer = 0 To cells.GetLength(0) - 1
            For col As Integer = 0 To cells.GetLength(1) - 1
                If Not found.ContainsKey(cells(row, col).gif_Index) Then found(cells(row, col).gif_Index) = New List(Of Drawing.Point)
                found(cells(row, col).gif_Index).Add(New Drawing.Point(row, col))
            Next
        Next
        Return found
    End Function

    Function Records() As Data.DataSet
        Dim ds As New Data.DataSet
        ds.ReadXml(RecordFile)
        Return ds
    End Function
End Module
