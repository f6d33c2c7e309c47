<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMateriaInscribirxHora
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTE: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgv_confirmar = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.b_cancelar = New System.Windows.Forms.Button()
        Me.b_inscribir = New System.Windows.Forms.Button()
        Me.lab_horaxdia = New System.Windows.Forms.Label()
        Me.lab_hora = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lab_dia = New System.Windows.Forms.Label()
        Me.gb_dia_hora = New System.Windows.Forms.GroupBox()
        Me.gb_instrucciones = New System.Windows.Forms.GroupBox()
        CType(Me.dgv_confirmar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb_dia_hora.SuspendLayout()
        Me.gb_instrucciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgv_confirmar
        '
        Me.dgv_confirmar.AllowUserToAddRows = False
        Me.dgv_confirmar.AllowUserToDeleteRows = False
        Me.dgv_confirmar.AllowUserToResizeColumns = False
        Me.dgv_confirmar.AllowUserToResizeRows = False
        Me.dgv_confirmar.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgv_confirmar.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgv_confirmar.BackgroundColor = System.Drawing.Color.White
        Me.dgv_confirmar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgv_confirmar.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_confirmar.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgv_confirmar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgv_confirmar.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgv_confirmar.GridColor = System.Drawing.Color.DimGray
        Me.dgv_confirmar.Location = New System.Drawing.Point(8, 52)
        Me.dgv_confirmar.Name = "dgv_confirmar"
        Me.dgv_confirmar.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgv_confirmar.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_confirmar.Size = New System.Drawing.Size(1325, 480)
        Me.dgv_confirmar.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(69, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Materias SATURADAS"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(69, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Materias EMPALMADAS"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Font = New System.Drawing.Font("Verdana", 9.5!, System.Drawing.FontStyle.Italic)
        Me.Label7.ForeColor = System.Drawing.Color.Blue
        Me.Label7.Location = New System.Drawing.Point(33, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(330, 18)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Marcar la Materia y Presionar el botón Inscribir."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(350, 67)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(203, 14)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Materia MARCADA para inscribir"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(351, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(132, 14)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Materias INSCRITAS"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.PictureBox3)
        Me.Panel1.Controls.Add(Me.PictureBox4)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.b_cancelar)
        Me.Panel1.Controls.Add(Me.b_inscribir)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(-2, 546)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1346, 107)
        Me.Panel1.TabIndex = 3
        '
        'PictureBox3
        '
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox3.Image = My.Resources.Resources.Inscritas
        Me.PictureBox3.Location = New System.Drawing.Point(292, 15)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 7
        Me.PictureBox3.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox4.Image = My.Resources.Resources.Inscribir
        Me.PictureBox4.Location = New System.Drawing.Point(292, 60)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 7
        Me.PictureBox4.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox2.Image = My.Resources.Resources.Empalmadas
        Me.PictureBox2.Location = New System.Drawing.Point(12, 60)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Image = My.Resources.Resources.Saturadas
        Me.PictureBox1.Location = New System.Drawing.Point(12, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'b_cancelar
        '
        Me.b_cancelar.BackgroundImage = My.Resources.Resources.Cancelar_Up
        Me.b_cancelar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.b_cancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.b_cancelar.FlatAppearance.BorderSize = 0
        Me.b_cancelar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_cancelar.Font = New System.Drawing.Font("Verdana", 9.5!, System.Drawing.FontStyle.Bold)
        Me.b_cancelar.ForeColor = System.Drawing.Color.White
        Me.b_cancelar.Location = New System.Drawing.Point(1055, 24)
        Me.b_cancelar.Name = "b_cancelar"
        Me.b_cancelar.Size = New System.Drawing.Size(101, 54)
        Me.b_cancelar.TabIndex = 3
        Me.b_cancelar.Text = "Cancelar"
        Me.b_cancelar.UseVisualStyleBackColor = True
        '
        'b_inscribir
        '
        Me.b_inscribir.BackgroundImage = My.Resources.Resources.Inscribir_Up
        Me.b_inscribir.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.b_inscribir.Enabled = False
        Me.b_inscribir.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.b_inscribir.FlatAppearance.BorderSize = 0
        Me.b_inscribir.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.b_inscribir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.b_inscribir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_inscribir.Font = New System.Drawing.Font("Verdana", 9.5!, System.Drawing.FontStyle.Bold)
        Me.b_inscribir.ForeColor = System.Drawing.Color.White
        Me.b_inscribir.Location = New System.Drawing.Point(912, 24)
        Me.b_inscribir.Name = "b_inscribir"
        Me.b_inscribir.Size = New System.Drawing.Size(98, 57)
        Me.b_inscribir.TabIndex = 2
        Me.b_inscribir.Text = "Inscribir"
        Me.b_inscribir.UseVisualStyleBackColor = True
        '
        'lab_horaxdia
        '
        Me.lab_horaxdia.AutoSize = True
        Me.lab_horaxdia.Font = New System.Drawing.Font("Verdana", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lab_horaxdia.Location = New System.Drawing.Point(31, 20)
        Me.lab_horaxdia.Name = "lab_horaxdia"
        Me.lab_horaxdia.Size = New System.Drawing.Size(48, 16)
        Me.lab_horaxdia.TabIndex = 0
        Me.lab_horaxdia.Text = "Hora:"
        '
        'lab_hora
        '
        Me.lab_hora.BackColor = System.Drawing.Color.White
        Me.lab_hora.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_hora.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Italic)
        Me.lab_hora.ForeColor = System.Drawing.Color.Blue
        Me.lab_hora.Location = New System.Drawing.Point(83, 17)
        Me.lab_hora.Name = "lab_hora"
        Me.lab_hora.Size = New System.Drawing.Size(58, 22)
        Me.lab_hora.TabIndex = 0
        Me.lab_hora.Text = "Horarios :"
        Me.lab_hora.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 9.5!, System.Drawing.FontStyle.Bold)
        Me.Label11.Location = New System.Drawing.Point(186, 20)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(36, 16)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Día:"
        '
        'lab_dia
        '
        Me.lab_dia.BackColor = System.Drawing.Color.White
        Me.lab_dia.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_dia.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Italic)
        Me.lab_dia.ForeColor = System.Drawing.Color.Blue
        Me.lab_dia.Location = New System.Drawing.Point(226, 17)
        Me.lab_dia.Name = "lab_dia"
        Me.lab_dia.Size = New System.Drawing.Size(112, 22)
        Me.lab_dia.TabIndex = 0
        Me.lab_dia.Text = "MIERCOLES"
        Me.lab_dia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gb_dia_hora
        '
        Me.gb_dia_hora.Controls.Add(Me.lab_dia)
        Me.gb_dia_hora.Controls.Add(Me.Label11)
        Me.gb_dia_hora.Controls.Add(Me.lab_horaxdia)
        Me.gb_dia_hora.Controls.Add(Me.lab_hora)
        Me.gb_dia_hora.Location = New System.Drawing.Point(649, 1)
        Me.gb_dia_hora.Name = "gb_dia_hora"
        Me.gb_dia_hora.Size = New System.Drawing.Size(371, 45)
        Me.gb_dia_hora.TabIndex = 0
        Me.gb_dia_hora.TabStop = False
        Me.gb_dia_hora.Text = "Día y Hora Seleccionados"
        '
        'gb_instrucciones
        '
        Me.gb_instrucciones.Controls.Add(Me.Label7)
        Me.gb_instrucciones.Location = New System.Drawing.Point(123, 1)
        Me.gb_instrucciones.Name = "gb_instrucciones"
        Me.gb_instrucciones.Size = New System.Drawing.Size(391, 45)
        Me.gb_instrucciones.TabIndex = 0
        Me.gb_instrucciones.TabStop = False
        Me.gb_instrucciones.Text = "Instrucciones"
        '
        'FMateriaInscribirxHora
        '
        Me.AcceptButton = Me.b_cancelar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1340, 653)
        Me.ControlBox = False
        Me.Controls.Add(Me.dgv_confirmar)
        Me.Controls.Add(Me.gb_instrucciones)
        Me.Controls.Add(Me.gb_dia_hora)
        Me.Controls.Add(Me.Panel1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1350, 683)
        Me.MinimizeBox = False
        Me.Name = "FMateriaInscribirxHora"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Grupos para Inscripción"
        Me.TopMost = True
        CType(Me.dgv_confirmar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb_dia_hora.ResumeLayout(False)
        Me.gb_dia_hora.PerformLayout()
        Me.gb_instrucciones.ResumeLayout(False)
        Me.gb_instrucciones.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgv_confirmar As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents b_inscribir As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lab_horaxdia As System.Windows.Forms.Label
    Friend WithEvents lab_hora As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lab_dia As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents gb_dia_hora As System.Windows.Forms.GroupBox
    Friend WithEvents gb_instrucciones As System.Windows.Forms.GroupBox

End Class
