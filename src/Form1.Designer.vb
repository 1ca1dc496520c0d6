Option Strict On
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    'フォームは、コンポーネントの一覧をクリーンアップするために、dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents picPad As System.Windows.Forms.PictureBox
    Friend WithEvents cdlOF As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuChangeWave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuChangeBack As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEnd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuChangeCursor As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.picPad = New System.Windows.Forms.PictureBox()
        Me.cdlOF = New System.Windows.Forms.OpenFileDialog()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.mnuChangeWave = New System.Windows.Forms.MenuItem()
        Me.mnuChangeBack = New System.Windows.Forms.MenuItem()
        Me.mnuChangeCursor = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuEnd = New System.Windows.Forms.MenuItem()
        CType(Me.picPad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picPad
        '
        Me.picPad.Location = New System.Drawing.Point(0, 0)
        Me.picPad.Name = "picPad"
        Me.picPad.Size = New System.Drawing.Size(192, 144)
        Me.picPad.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPad.TabIndex = 0
        Me.picPad.TabStop = False
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuChangeWave, Me.mnuChangeBack, Me.mnuChangeCursor, Me.MenuItem2, Me.mnuEnd})
        '
        'mnuChangeWave
        '
        Me.mnuChangeWave.Index = 0
        Me.mnuChangeWave.Text = "波形の変更(&W)"
        '
        'mnuChangeBack
        '
        Me.mnuChangeBack.Index = 1
        Me.mnuChangeBack.Text = "背景の変更(&B)"
        '
        'mnuChangeCursor
        '
        Me.mnuChangeCursor.Index = 2
        Me.mnuChangeCursor.Text = "カーソルの変更(&C)"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.Text = "-"
        '
        'mnuEnd
        '
        Me.mnuEnd.Index = 4
        Me.mnuEnd.Text = "終了(&X)"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.picPad)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "ソフトテルミン"
        CType(Me.picPad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
