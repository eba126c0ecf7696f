Namespace Alien
Partial Public Class frmAlien
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents timerClock As System.Windows.Forms.Timer
    Friend WithEvents picScreen As System.Windows.Forms.PictureBox
    Friend WithEvents picShip As System.Windows.Forms.PictureBox
    Friend WithEvents picCruiser As System.Windows.Forms.PictureBox
    Friend WithEvents picRaider As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAlien))
        Me.picScreen = New System.Windows.Forms.PictureBox
        Me.timerClock = New System.Windows.Forms.Timer(Me.components)
        Me.picShip = New System.Windows.Forms.PictureBox
        Me.picCruiser = New System.Windows.Forms.PictureBox
        Me.picRaider = New System.Windows.Forms.PictureBox
        Me.picTank = New System.Windows.Forms.PictureBox
        Me.picShield = New System.Windows.Forms.PictureBox
        Me.picExplode = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picScreen
        '
        Me.picScreen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.picScreen.BackColor = System.Drawing.Color.Black
        Me.picScreen.Location = New System.Drawing.Point(8, 8)
        Me.picScreen.Name = "picScreen"
        Me.picScreen.Size = New System.Drawing.Size(640, 480)
        Me.picScreen.TabIndex = 0
        Me.picScreen.TabStop = False
        '
        'timerClock
        '
        Me.timerClock.Interval = 50
        '
        'picShip
        '
        Me.picShip.Image = CType(resources.GetObject("picShip.Image"), System.Drawing.Image)
        Me.picShip.Location = New System.Drawing.Point(40, 344)
        Me.picShip.Name = "picShip"
        Me.picShip.Size = New System.Drawing.Size(64, 24)
        Me.picShip.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picShip.TabIndex = 1
        Me.picShip.TabStop = False
        Me.picShip.Visible = False
        '
        'picCruiser
        '
        Me.picCruiser.Image = CType(resources.GetObject("picCruiser.Image"), System.Drawing.Image)
        Me.picCruiser.Location = New System.Drawing.Point(128, 344)
        Me.picCruiser.Name = "picCruiser"
        Me.picCruiser.Size = New System.Drawing.Size(24, 16)
        Me.picCruiser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picCruiser.TabIndex = 2
        Me.picCruiser.TabStop = False
        Me.picCruiser.Visible = False
        '
        'picRaider
        '
        Me.picRaider.Image = CType(resources.GetObject("picRaider.Image"), System.Drawing.Image)
        Me.picRaider.Location = New System.Drawing.Point(224, 344)
        Me.picRaider.Name = "picRaider"
        Me.picRaider.Size = New System.Drawing.Size(50, 35)
        Me.picRaider.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picRaider.TabIndex = 3
        Me.picRaider.TabStop = False
        Me.picRaider.Visible = False
        '
        'picTank
        '
        Me.picTank.Image = CType(resources.GetObject("picTank.Image"), System.Drawing.Image)
        Me.picTank.Location = New System.Drawing.Point(320, 344)
        Me.picTank.Name = "picTank"
        Me.picTank.Size = New System.Drawing.Size(64, 26)
        Me.picTank.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picTank.TabIndex = 4
        Me.picTank.TabStop = False
        Me.picTank.Visible = False
        '
        'picShield
        '
        Me.picShield.Image = CType(resources.GetObject("picShield.Image"), System.Drawing.Image)
        Me.picShield.Location = New System.Drawing.Point(424, 344)
        Me.picShield.Name = "picShield"
        Me.picShield.Size = New System.Drawing.Size(64, 13)
        Me.picShield.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picShield.TabIndex = 5
        Me.picShield.TabStop = False
        Me.picShield.Visible = False
        '
        'picExplode
        '
        Me.picExplode.Image = CType(resources.GetObject("picExplode.Image"), System.Drawing.Image)
        Me.picExplode.Location = New System.Drawing.Point(512, 336)
        Me.picExplode.Name = "picExplode"
        Me.picExplode.Size = New System.Drawing.Size(80, 51)
        Me.picExplode.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picExplode.TabIndex = 6
        Me.picExplode.TabStop = False
        Me.picExplode.Visible = False
        '
        'frmAlien
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 494)
        Me.Controls.Add(Me.picExplode)
        Me.Controls.Add(Me.picShield)
        Me.Controls.Add(Me.picTank)
        Me.Controls.Add(Me.picRaider)
        Me.Controls.Add(Me.picCruiser)
        Me.Controls.Add(Me.picShip)
        Me.Controls.Add(Me.picScreen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmAlien"
        Me.Text = "Alien"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents picTank As System.Windows.Forms.PictureBox
    Friend WithEvents picShield As System.Windows.Forms.PictureBox
    Friend WithEvents picExplode As System.Windows.Forms.PictureBox

End Class
End Namespace
