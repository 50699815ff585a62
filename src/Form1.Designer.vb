<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtStick = New System.Windows.Forms.TextBox()
        Me.btnStick = New System.Windows.Forms.Button()
        Me.txtDaten = New System.Windows.Forms.TextBox()
        Me.btnDaten = New System.Windows.Forms.Button()
        Me.txtDatenMd5 = New System.Windows.Forms.TextBox()
        Me.lblDatenMd5 = New System.Windows.Forms.Label()
        Me.txtOut = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtStick
        '
        Me.txtStick.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStick.Location = New System.Drawing.Point(12, 14)
        Me.txtStick.Name = "txtStick"
        Me.txtStick.Size = New System.Drawing.Size(157, 20)
        Me.txtStick.TabIndex = 0
        '
        'btnStick
        '
        Me.btnStick.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStick.Location = New System.Drawing.Point(175, 12)
        Me.btnStick.Name = "btnStick"
        Me.btnStick.Size = New System.Drawing.Size(97, 23)
        Me.btnStick.TabIndex = 1
        Me.btnStick.Text = "Stick prüfen"
        Me.btnStick.UseVisualStyleBackColor = True
        '
        'txtDaten
        '
        Me.txtDaten.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDaten.Location = New System.Drawing.Point(12, 43)
        Me.txtDaten.Name = "txtDaten"
        Me.txtDaten.Size = New System.Drawing.Size(157, 20)
        Me.txtDaten.TabIndex = 2
        '
        'btnDaten
        '
        Me.btnDaten.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDaten.Location = New System.Drawing.Point(175, 41)
        Me.btnDaten.Name = "btnDaten"
        Me.btnDaten.Size = New System.Drawing.Size(97, 23)
        Me.btnDaten.TabIndex = 3
        Me.btnDaten.Text = "AddOns prüfen"
        Me.btnDaten.UseVisualStyleBackColor = True
        '
        'txtDatenMd5
        '
        Me.txtDatenMd5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatenMd5.Location = New System.Drawing.Point(70, 70)
        Me.txtDatenMd5.Name = "txtDatenMd5"
        Me.txtDatenMd5.Size = New System.Drawing.Size(202, 20)
        Me.txtDatenMd5.TabIndex = 5
        '
        'lblDatenMd5
        '
        Me.lblDatenMd5.AutoSize = True
        Me.lblDatenMd5.Location = New System.Drawing.Point(12, 73)
        Me.lblDatenMd5.Name = "lblDatenMd5"
        Me.lblDatenMd5.Size = New System.Drawing.Size(52, 13)
        Me.lblDatenMd5.TabIndex = 4
        Me.lblDatenMd5.Text = "Prüfdatei:"
        '
        'txtOut
        '
        Me.txtOut.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOut.BackColor = System.Drawing.SystemColors.WindowText
        Me.txtOut.ForeColor = System.Drawing.SystemColors.Window
        Me.txtOut.Location = New System.Drawing.Point(12, 96)
        Me.txtOut.Multiline = True
        Me.txtOut.Name = "txtOut"
        Me.txtOut.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtOut.Size = New System.Drawing.Size(260, 154)
        Me.txtOut.TabIndex = 6
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.txtOut)
        Me.Controls.Add(Me.lblDatenMd5)
        Me.Controls.Add(Me.txtDatenMd5)
        Me.Controls.Add(Me.btnDaten)
        Me.Controls.Add(Me.btnStick)
        Me.Controls.Add(Me.txtDaten)
        Me.Controls.Add(Me.txtStick)
        Me.Name = "Form1"
        Me.Text = "Zusi Prüfsummenprogramm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtStick As System.Windows.Forms.TextBox
    Friend WithEvents btnStick As System.Windows.Forms.Button
    Friend WithEvents txtDaten As System.Windows.Forms.TextBox
    Friend WithEvents btnDaten As System.Windows.Forms.Button
    Friend WithEvents txtDatenMd5 As System.Windows.Forms.TextBox
    Friend WithEvents lblDatenMd5 As System.Windows.Forms.Label
    Friend WithEvents txtOut As System.Windows.Forms.TextBox

End Class
