<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.lblCodeOrg = New System.Windows.Forms.Label()
        Me.txtCodeOrg = New System.Windows.Forms.TextBox()
        Me.txtPackage = New System.Windows.Forms.TextBox()
        Me.lblPackage = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(128, 197)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(144, 41)
        Me.btnExport.TabIndex = 0
        Me.btnExport.Text = "Экспортировать в XML"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'lblCodeOrg
        '
        Me.lblCodeOrg.AutoSize = True
        Me.lblCodeOrg.Location = New System.Drawing.Point(12, 15)
        Me.lblCodeOrg.Name = "lblCodeOrg"
        Me.lblCodeOrg.Size = New System.Drawing.Size(97, 13)
        Me.lblCodeOrg.TabIndex = 1
        Me.lblCodeOrg.Text = "Код организации:"
        '
        'txtCodeOrg
        '
        Me.txtCodeOrg.Location = New System.Drawing.Point(112, 12)
        Me.txtCodeOrg.Name = "txtCodeOrg"
        Me.txtCodeOrg.Size = New System.Drawing.Size(100, 20)
        Me.txtCodeOrg.TabIndex = 2
        Me.txtCodeOrg.Text = "0150"
        '
        'txtPackage
        '
        Me.txtPackage.Location = New System.Drawing.Point(112, 42)
        Me.txtPackage.Name = "txtPackage"
        Me.txtPackage.Size = New System.Drawing.Size(100, 20)
        Me.txtPackage.TabIndex = 4
        Me.txtPackage.Text = "001"
        '
        'lblPackage
        '
        Me.lblPackage.AutoSize = True
        Me.lblPackage.Location = New System.Drawing.Point(12, 45)
        Me.lblPackage.Name = "lblPackage"
        Me.lblPackage.Size = New System.Drawing.Size(82, 13)
        Me.lblPackage.TabIndex = 3
        Me.lblPackage.Text = "Номер пакета:"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.txtPackage)
        Me.Controls.Add(Me.lblPackage)
        Me.Controls.Add(Me.txtCodeOrg)
        Me.Controls.Add(Me.lblCodeOrg)
        Me.Controls.Add(Me.btnExport)
        Me.Name = "frmMain"
        Me.Text = "EGISSO RALMERIX"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents lblCodeOrg As System.Windows.Forms.Label
    Friend WithEvents txtCodeOrg As System.Windows.Forms.TextBox
    Friend WithEvents txtPackage As System.Windows.Forms.TextBox
    Friend WithEvents lblPackage As System.Windows.Forms.Label

End Class
