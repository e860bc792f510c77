Partial Class Form1
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub ' Dispose

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLevel1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLevel2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLevel3 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents timer_newRecord As System.Windows.Forms.Timer
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem16 = New System.Windows.Forms.MenuItem()
        Me.mnuLevel1 = New System.Windows.Forms.MenuItem()
        Me.mnuLevel2 = New System.Windows.Forms.MenuItem()
        Me.mnuLevel3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.Timer4 = New System.Windows.Forms.Timer()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.timer_newRecord = New System.Windows.Forms.Timer()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        '
        'timer1
        '
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuExit)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.MenuItem16)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem1.Text = "Menu"
        '
        'MenuItem16
        '
        Me.MenuItem16.MenuItems.Add(Me.mnuLevel1)
        Me.MenuItem16.MenuItems.Add(Me.mnuLevel2)
        Me.MenuItem16.MenuItems.Add(Me.mnuLevel3)
        Me.MenuItem16.Text = "Level"
        '
        'mnuLevel1
        '
        Me.mnuLevel1.Text = "Level 1"
        '
        'mnuLevel2
        '
        Me.mnuLevel2.Text = "Level 2"
        '
        'mnuLevel3
        '
        Me.mnuLevel3.Text = "Level 3"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem2.Text = "View Record Time"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "Level 1"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "Level 2"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "Level 3"
        '
        'Timer4
        '
        Me.Timer4.Interval = 500
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.Enabled = False
        Me.TextBox1.Font = New System.Drawing.Font("Nina", 9.75!, System.Drawing.FontStyle.Regular)
        Me.TextBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox1.Location = New System.Drawing.Point(4, 8)
        Me.TextBox1.Size = New System.Drawing.Size(66, 23)
        Me.TextBox1.Text = ""
        Me.TextBox1.Visible = False
        '
        'timer_newRecord
        '
        Me.timer_newRecord.Interval = 3000
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "About..."
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "-"
        '
        'Form1
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(15, Byte), Integer))
        Me.Controls.Add(Me.TextBox1)
        Me.Font = New System.Drawing.Font("Nina", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Menu = Me.MainMenu1
        Me.Text = "SmartPairs"

    End Sub

End Class
