<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCompras
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.TxbAño = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxbSucursal = New System.Windows.Forms.TextBox()
        Me.TxbSvrSql = New System.Windows.Forms.TextBox()
        Me.TxbSvrLic = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnDiasAnt = New System.Windows.Forms.Button()
        Me.BtnSend = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.TxbTask = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TxbToken = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TxbUri = New System.Windows.Forms.TextBox()
        Me.BtnCrear = New System.Windows.Forms.Button()
        Me.NUpDw = New System.Windows.Forms.NumericUpDown()
        Me.BGWCompras = New System.ComponentModel.BackgroundWorker()
        Me.GroupBox10.SuspendLayout()
        CType(Me.NUpDw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.TxbAño)
        Me.GroupBox10.Controls.Add(Me.Label6)
        Me.GroupBox10.Controls.Add(Me.Label1)
        Me.GroupBox10.Controls.Add(Me.TxbSucursal)
        Me.GroupBox10.Controls.Add(Me.TxbSvrSql)
        Me.GroupBox10.Controls.Add(Me.TxbSvrLic)
        Me.GroupBox10.Controls.Add(Me.Label5)
        Me.GroupBox10.Controls.Add(Me.BtnDiasAnt)
        Me.GroupBox10.Controls.Add(Me.BtnSend)
        Me.GroupBox10.Controls.Add(Me.Label4)
        Me.GroupBox10.Controls.Add(Me.BtnSave)
        Me.GroupBox10.Controls.Add(Me.TxbTask)
        Me.GroupBox10.Controls.Add(Me.Label2)
        Me.GroupBox10.Controls.Add(Me.Label30)
        Me.GroupBox10.Controls.Add(Me.TxbToken)
        Me.GroupBox10.Controls.Add(Me.Label3)
        Me.GroupBox10.Controls.Add(Me.Label29)
        Me.GroupBox10.Controls.Add(Me.TxbUri)
        Me.GroupBox10.Controls.Add(Me.BtnCrear)
        Me.GroupBox10.Controls.Add(Me.NUpDw)
        Me.GroupBox10.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(521, 231)
        Me.GroupBox10.TabIndex = 132
        Me.GroupBox10.TabStop = False
        '
        'TxbAño
        '
        Me.TxbAño.Location = New System.Drawing.Point(391, 11)
        Me.TxbAño.MaxLength = 6
        Me.TxbAño.Name = "TxbAño"
        Me.TxbAño.Size = New System.Drawing.Size(45, 20)
        Me.TxbAño.TabIndex = 32
        Me.TxbAño.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(361, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Año:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(44, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Sucursal:"
        '
        'TxbSucursal
        '
        Me.TxbSucursal.Location = New System.Drawing.Point(105, 11)
        Me.TxbSucursal.Name = "TxbSucursal"
        Me.TxbSucursal.Size = New System.Drawing.Size(26, 20)
        Me.TxbSucursal.TabIndex = 30
        '
        'TxbSvrSql
        '
        Me.TxbSvrSql.Location = New System.Drawing.Point(105, 37)
        Me.TxbSvrSql.Name = "TxbSvrSql"
        Me.TxbSvrSql.Size = New System.Drawing.Size(220, 20)
        Me.TxbSvrSql.TabIndex = 2
        '
        'TxbSvrLic
        '
        Me.TxbSvrLic.Location = New System.Drawing.Point(391, 37)
        Me.TxbSvrLic.MaxLength = 6
        Me.TxbSvrLic.Name = "TxbSvrLic"
        Me.TxbSvrLic.Size = New System.Drawing.Size(45, 20)
        Me.TxbSvrLic.TabIndex = 28
        Me.TxbSvrLic.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(331, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Licencia:"
        '
        'BtnDiasAnt
        '
        Me.BtnDiasAnt.Location = New System.Drawing.Point(442, 89)
        Me.BtnDiasAnt.Name = "BtnDiasAnt"
        Me.BtnDiasAnt.Size = New System.Drawing.Size(75, 20)
        Me.BtnDiasAnt.TabIndex = 27
        Me.BtnDiasAnt.Text = "------"
        Me.BtnDiasAnt.UseVisualStyleBackColor = True
        '
        'BtnSend
        '
        Me.BtnSend.Location = New System.Drawing.Point(442, 40)
        Me.BtnSend.Name = "BtnSend"
        Me.BtnSend.Size = New System.Drawing.Size(75, 47)
        Me.BtnSend.TabIndex = 26
        Me.BtnSend.Text = "Generar y Enviar Archivo"
        Me.BtnSend.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(33, 92)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Token:"
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(442, 9)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(75, 23)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.Text = "Grabar."
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'TxbTask
        '
        Me.TxbTask.Location = New System.Drawing.Point(6, 155)
        Me.TxbTask.Multiline = True
        Me.TxbTask.Name = "TxbTask"
        Me.TxbTask.ReadOnly = True
        Me.TxbTask.Size = New System.Drawing.Size(511, 68)
        Me.TxbTask.TabIndex = 22
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Instancia BDOpe:"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(3, 117)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(73, 13)
        Me.Label30.TabIndex = 25
        Me.Label30.Text = "Enviar cada"
        '
        'TxbToken
        '
        Me.TxbToken.Location = New System.Drawing.Point(77, 89)
        Me.TxbToken.Name = "TxbToken"
        Me.TxbToken.Size = New System.Drawing.Size(359, 20)
        Me.TxbToken.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(45, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "URI:"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(123, 117)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(49, 13)
        Me.Label29.TabIndex = 24
        Me.Label29.Text = "Minutos"
        '
        'TxbUri
        '
        Me.TxbUri.Location = New System.Drawing.Point(77, 63)
        Me.TxbUri.Name = "TxbUri"
        Me.TxbUri.Size = New System.Drawing.Size(359, 20)
        Me.TxbUri.TabIndex = 4
        '
        'BtnCrear
        '
        Me.BtnCrear.Location = New System.Drawing.Point(442, 115)
        Me.BtnCrear.Name = "BtnCrear"
        Me.BtnCrear.Size = New System.Drawing.Size(75, 34)
        Me.BtnCrear.TabIndex = 10
        Me.BtnCrear.Text = "Crear Tarea"
        Me.BtnCrear.UseVisualStyleBackColor = True
        '
        'NUpDw
        '
        Me.NUpDw.Location = New System.Drawing.Point(77, 115)
        Me.NUpDw.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.NUpDw.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NUpDw.Name = "NUpDw"
        Me.NUpDw.Size = New System.Drawing.Size(40, 20)
        Me.NUpDw.TabIndex = 23
        Me.NUpDw.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BGWCompras
        '
        Me.BGWCompras.WorkerReportsProgress = True
        Me.BGWCompras.WorkerSupportsCancellation = True
        '
        'FrmCompras
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(545, 255)
        Me.Controls.Add(Me.GroupBox10)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCompras"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ComprasPOST"
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        CType(Me.NUpDw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents BtnDiasAnt As Button
    Friend WithEvents BtnSend As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents BtnSave As Button
    Friend WithEvents TxbTask As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxbSvrSql As TextBox
    Friend WithEvents Label30 As Label
    Friend WithEvents TxbToken As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label29 As Label
    Friend WithEvents TxbUri As TextBox
    Friend WithEvents BtnCrear As Button
    Friend WithEvents NUpDw As NumericUpDown
    Friend WithEvents Label5 As Label
    Friend WithEvents TxbSvrLic As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxbSucursal As TextBox
    Friend WithEvents TxbAño As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents BGWCompras As System.ComponentModel.BackgroundWorker
End Class
