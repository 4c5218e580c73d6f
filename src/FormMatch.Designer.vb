<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMatch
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
        Me.dgvMatch = New System.Windows.Forms.DataGridView()
        Me.cbUnit = New System.Windows.Forms.ComboBox()
        Me.cbMat = New System.Windows.Forms.ComboBox()
        CType(Me.dgvMatch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvMatch
        '
        Me.dgvMatch.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvMatch.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMatch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMatch.Location = New System.Drawing.Point(0, 0)
        Me.dgvMatch.Name = "dgvMatch"
        Me.dgvMatch.Size = New System.Drawing.Size(435, 262)
        Me.dgvMatch.TabIndex = 0
        '
        'cbUnit
        '
        Me.cbUnit.FormattingEnabled = True
        Me.cbUnit.Items.AddRange(New Object() {"шт.", "пог.м", "кв.м", "куб.м"})
        Me.cbUnit.Location = New System.Drawing.Point(86, 12)
        Me.cbUnit.Name = "cbUnit"
        Me.cbUnit.Size = New System.Drawing.Size(53, 21)
        Me.cbUnit.TabIndex = 1
        '
        'cbMat
        '
        Me.cbMat.FormattingEnabled = True
        Me.cbMat.Location = New System.Drawing.Point(13, 12)
        Me.cbMat.Name = "cbMat"
        Me.cbMat.Size = New System.Drawing.Size(67, 21)
        Me.cbMat.TabIndex = 2
        '
        'FormMatch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 262)
        Me.Controls.Add(Me.cbMat)
        Me.Controls.Add(Me.cbUnit)
        Me.Controls.Add(Me.dgvMatch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "FormMatch"
        Me.Text = "Привязки"
        CType(Me.dgvMatch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvMatch As System.Windows.Forms.DataGridView
    Friend WithEvents cbUnit As System.Windows.Forms.ComboBox
    Friend WithEvents cbMat As System.Windows.Forms.ComboBox
End Class
