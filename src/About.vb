Imports Microsoft.WindowsCE.Forms

Partial Public Class About

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Designer code sets no form size; 182 wide fits the 176-pixel logo and credits label.
        Me.Size = New System.Drawing.Size(182, 235)
    End Sub
End Class
