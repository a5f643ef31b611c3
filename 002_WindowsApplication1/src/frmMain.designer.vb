<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnDePers = New System.Windows.Forms.Button()
        Me.btnDePersMintrud = New System.Windows.Forms.Button()
        Me.btnReNameMintrud = New System.Windows.Forms.Button()
        Me.txtCodeOrg = New System.Windows.Forms.TextBox()
        Me.lblCodeOrg = New System.Windows.Forms.Label()
        Me.lblPackage = New System.Windows.Forms.Label()
        Me.txtPackage = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(131, 214)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(141, 36)
        Me.btnExport.TabIndex = 0
        Me.btnExport.Text = "Экспортировать в XML"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'btnDePers
        '
        Me.btnDePers.Location = New System.Drawing.Point(131, 170)
        Me.btnDePers.Name = "btnDePers"
        Me.btnDePers.Size = New System.Drawing.Size(141, 36)
        Me.btnDePers.TabIndex = 2
        Me.btnDePers.Text = "Обезличивание"
        Me.btnDePers.UseVisualStyleBackColor = True
        '
        'btnDePersMintrud
        '
        Me.btnDePersMintrud.Location = New System.Drawing.Point(162, 80)
        Me.btnDePersMintrud.Name = "btnDePersMintrud"
        Me.btnDePersMintrud.Size = New System.Drawing.Size(110, 41)
        Me.btnDePersMintrud.TabIndex = 3
        Me.btnDePersMintrud.Text = "Обезличить Минтруд"
        Me.btnDePersMintrud.UseVisualStyleBackColor = True
        '
        'btnReNameMintrud
        '
        Me.btnReNameMintrud.Location = New System.Drawing.Point(15, 88)
        Me.btnReNameMintrud.Name = "btnReNameMintrud"
        Me.btnReNameMintrud.Size = New System.Drawing.Size(104, 33)
        Me.btnReNameMintrud.TabIndex = 4
        Me.btnReNameMintrud.Text = "Переименовать"
        Me.btnReNameMintrud.UseVisualStyleBackColor = True
        '
        'txtCodeOrg
        '
        Me.txtCodeOrg.Location = New System.Drawing.Point(112, 12)
        Me.txtCodeOrg.Name = "txtCodeOrg"
        Me.txtCodeOrg.Size = New System.Drawing.Size(100, 20)
        Me.txtCodeOrg.TabIndex = 6
        Me.txtCodeOrg.Text = "0150"
        '
        'lblCodeOrg
        '
        Me.lblCodeOrg.AutoSize = True
        Me.lblCodeOrg.Location = New System.Drawing.Point(12, 15)
        Me.lblCodeOrg.Name = "lblCodeOrg"
        Me.lblCodeOrg.Size = New System.Drawing.Size(97, 13)
        Me.lblCodeOrg.TabIndex = 7
        Me.lblCodeOrg.Text = "Код организации:"
        '
        'lblPackage
        '
        Me.lblPackage.AutoSize = True
        Me.lblPackage.Location = New System.Drawing.Point(12, 45)
        Me.lblPackage.Name = "lblPackage"
        Me.lblPackage.Size = New System.Drawing.Size(82, 13)
        Me.lblPackage.TabIndex = 9
        Me.lblPackage.Text = "Номер пакета:"
        '
        'txtPackage
        '
        Me.txtPackage.Location = New System.Drawing.Point(112, 42)
        Me.txtPackage.Name = "txtPackage"
        Me.txtPackage.Size = New System.Drawing.Size(100, 20)
        Me.txtPackage.TabIndex = 8
        Me.txtPackage.Text = "001"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.lblPackage)
        Me.Controls.Add(Me.txtPackage)
        Me.Controls.Add(Me.lblCodeOrg)
        Me.Controls.Add(Me.txtCodeOrg)
        Me.Controls.Add(Me.btnReNameMintrud)
        Me.Controls.Add(Me.btnDePersMintrud)
        Me.Controls.Add(Me.btnDePers)
        Me.Controls.Add(Me.btnExport)
        Me.Name = "frmMain"
        Me.Text = "EGISSO FaktNazn"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnDePers As System.Windows.Forms.Button
    Friend WithEvents btnDePersMintrud As System.Windows.Forms.Button
    Friend WithEvents btnReNameMintrud As System.Windows.Forms.Button
    Friend WithEvents txtCodeOrg As System.Windows.Forms.TextBox
    Friend WithEvents lblCodeOrg As System.Windows.Forms.Label
    Friend WithEvents lblPackage As System.Windows.Forms.Label
    Friend WithEvents txtPackage As System.Windows.Forms.TextBox

End Class
