<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBubble
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.mniNewGame = New System.Windows.Forms.MenuItem()
        Me.mniMore = New System.Windows.Forms.MenuItem()
        Me.mniExit = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mniSkin = New System.Windows.Forms.MenuItem()
        Me.mniUpdateCheck = New System.Windows.Forms.MenuItem()
        Me.mniWebsite = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mniNewGame)
        Me.mnuMain.MenuItems.Add(Me.mniMore)
        '
        'mniNewGame
        '
        Me.mniNewGame.Text = "New Game"
        '
        'mniMore
        '
        Me.mniMore.MenuItems.Add(Me.mniSkin)
        Me.mniMore.MenuItems.Add(Me.MenuItem2)
        Me.mniMore.MenuItems.Add(Me.mniUpdateCheck)
        Me.mniMore.MenuItems.Add(Me.mniWebsite)
        Me.mniMore.MenuItems.Add(Me.MenuItem1)
        Me.mniMore.MenuItems.Add(Me.mniExit)
        Me.mniMore.Text = "More"
        '
        'mniExit
        '
        Me.mniExit.Text = "Exit"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mniSkin
        '
        Me.mniSkin.Text = "Skin"
        '
        'mniUpdateCheck
        '
        Me.mniUpdateCheck.Text = "Check for Updates"
        '
        'mniWebsite
        '
        Me.mniWebsite.Text = "Visit BelbeNo's Website"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'frmBubble
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Menu = Me.mnuMain
        Me.Name = "frmBubble"
        Me.Text = "BelbeNo's Bubble Crusher"
        Me.ResumeLayout(False)

    End Sub
    Private mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mniNewGame As System.Windows.Forms.MenuItem
    Friend WithEvents mniMore As System.Windows.Forms.MenuItem
    Friend WithEvents mniSkin As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mniExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mniUpdateCheck As System.Windows.Forms.MenuItem
    Friend WithEvents mniWebsite As System.Windows.Forms.MenuItem

End Class
