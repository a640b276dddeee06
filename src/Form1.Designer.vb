<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.TabPageDonnées = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBoxHauteur = New System.Windows.Forms.TextBox
        Me.TextBoxLargeur = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.ButtonChoixPhotos = New System.Windows.Forms.Button
        Me.TabPagePhotos = New System.Windows.Forms.TabPage
        Me.PictureBoxZoom = New System.Windows.Forms.PictureBox
        Me.PictureBox = New System.Windows.Forms.PictureBox
        Me.TabPageModeEmploi = New System.Windows.Forms.TabPage
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.TabControl.SuspendLayout()
        Me.TabPageDonnées.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPagePhotos.SuspendLayout()
        CType(Me.PictureBoxZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageModeEmploi.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPageDonnées)
        Me.TabControl.Controls.Add(Me.TabPagePhotos)
        Me.TabControl.Controls.Add(Me.TabPageModeEmploi)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(0, 0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(592, 366)
        Me.TabControl.TabIndex = 0
        '
        'TabPageDonnées
        '
        Me.TabPageDonnées.Controls.Add(Me.GroupBox1)
        Me.TabPageDonnées.Controls.Add(Me.ButtonChoixPhotos)
        Me.TabPageDonnées.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDonnées.Name = "TabPageDonnées"
        Me.TabPageDonnées.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDonnées.Size = New System.Drawing.Size(584, 340)
        Me.TabPageDonnées.TabIndex = 0
        Me.TabPageDonnées.Text = "Données"
        Me.TabPageDonnées.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.TextBoxHauteur)
        Me.GroupBox1.Controls.Add(Me.TextBoxLargeur)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 43)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(218, 81)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Dimmension finale choisie pour les photos"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(126, 51)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(33, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "pixels"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(126, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(33, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "pixels"
        '
        'TextBoxHauteur
        '
        Me.TextBoxHauteur.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.TextBoxHauteur.Location = New System.Drawing.Point(57, 48)
        Me.TextBoxHauteur.Name = "TextBoxHauteur"
        Me.TextBoxHauteur.Size = New System.Drawing.Size(63, 20)
        Me.TextBoxHauteur.TabIndex = 3
        '
        'TextBoxLargeur
        '
        Me.TextBoxLargeur.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.TextBoxLargeur.Location = New System.Drawing.Point(57, 25)
        Me.TextBoxLargeur.Name = "TextBoxLargeur"
        Me.TextBoxLargeur.Size = New System.Drawing.Size(63, 20)
        Me.TextBoxLargeur.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Hauteur"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Largeur"
        '
        'ButtonChoixPhotos
        '
        Me.ButtonChoixPhotos.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.ButtonChoixPhotos.Location = New System.Drawing.Point(8, 6)
        Me.ButtonChoixPhotos.Name = "ButtonChoixPhotos"
        Me.ButtonChoixPhotos.Size = New System.Drawing.Size(218, 25)
        Me.ButtonChoixPhotos.TabIndex = 0
        Me.ButtonChoixPhotos.Text = "Choix du dossier de photos"
        Me.ButtonChoixPhotos.UseVisualStyleBackColor = False
        '
        'TabPagePhotos
        '
        Me.TabPagePhotos.Controls.Add(Me.PictureBoxZoom)
        Me.TabPagePhotos.Controls.Add(Me.PictureBox)
        Me.TabPagePhotos.Location = New System.Drawing.Point(4, 22)
        Me.TabPagePhotos.Name = "TabPagePhotos"
        Me.TabPagePhotos.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPagePhotos.Size = New System.Drawing.Size(584, 340)
        Me.TabPagePhotos.TabIndex = 1
        Me.TabPagePhotos.Text = "Photos"
        Me.TabPagePhotos.UseVisualStyleBackColor = True
        '
        'PictureBoxZoom
        '
        Me.PictureBoxZoom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxZoom.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.PictureBoxZoom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBoxZoom.Location = New System.Drawing.Point(556, 0)
        Me.PictureBoxZoom.Name = "PictureBoxZoom"
        Me.PictureBoxZoom.Size = New System.Drawing.Size(25, 328)
        Me.PictureBoxZoom.TabIndex = 1
        Me.PictureBoxZoom.TabStop = False
        '
        'PictureBox
        '
        Me.PictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(547, 340)
        Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox.TabIndex = 0
        Me.PictureBox.TabStop = False
        '
        'TabPageModeEmploi
        '
        Me.TabPageModeEmploi.Controls.Add(Me.RichTextBox1)
        Me.TabPageModeEmploi.Location = New System.Drawing.Point(4, 22)
        Me.TabPageModeEmploi.Name = "TabPageModeEmploi"
        Me.TabPageModeEmploi.Size = New System.Drawing.Size(584, 340)
        Me.TabPageModeEmploi.TabIndex = 2
        Me.TabPageModeEmploi.Text = "Mode d'emploi"
        Me.TabPageModeEmploi.UseVisualStyleBackColor = True
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(584, 340)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = resources.GetString("RichTextBox1.Text")
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 366)
        Me.Controls.Add(Me.TabControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(248, 190)
        Me.Name = "Form1"
        Me.Text = "Recadrage de photos"
        Me.TabControl.ResumeLayout(False)
        Me.TabPageDonnées.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPagePhotos.ResumeLayout(False)
        CType(Me.PictureBoxZoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageModeEmploi.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPageDonnées As System.Windows.Forms.TabPage
    Friend WithEvents TabPagePhotos As System.Windows.Forms.TabPage
    Friend WithEvents ButtonChoixPhotos As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxHauteur As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLargeur As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxZoom As System.Windows.Forms.PictureBox
    Friend WithEvents TabPageModeEmploi As System.Windows.Forms.TabPage
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox

End Class
