<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMateriaInscribirxMaterias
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.dgv_confirmar = New System.Windows.Forms.DataGridView
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.lab_materia1 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.label = New System.Windows.Forms.Label
        Me.lab_materia2 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.b_cancelar = New System.Windows.Forms.Button
        Me.b_inscribir = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.dgv_confirmar2 = New System.Windows.Forms.DataGridView
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.lab_materia3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lab_materia4 = New System.Windows.Forms.Label
        CType(Me.dgv_confirmar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.dgv_confirmar2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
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
        Me.dgv_confirmar.Location = New System.Drawing.Point(2, 93)
        Me.dgv_confirmar.Name = "dgv_confirmar"
        Me.dgv_confirmar.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgv_confirmar.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_confirmar.Size = New System.Drawing.Size(990, 193)
        Me.dgv_confirmar.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(68, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "SATURADAS"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.White
        Me.Label21.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label21.ForeColor = System.Drawing.Color.Black
        Me.Label21.Location = New System.Drawing.Point(215, 30)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(91, 14)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "EMPALMADAS"
        '
        'lab_materia1
        '
        Me.lab_materia1.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.lab_materia1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_materia1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_materia1.ForeColor = System.Drawing.Color.Black
        Me.lab_materia1.Location = New System.Drawing.Point(102, 7)
        Me.lab_materia1.Name = "lab_materia1"
        Me.lab_materia1.Size = New System.Drawing.Size(264, 58)
        Me.lab_materia1.TabIndex = 0
        Me.lab_materia1.Text = "Materia:"
        Me.lab_materia1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Blue
        Me.Label7.Location = New System.Drawing.Point(352, 74)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(291, 16)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Marcar la materia y presionar el botón inscribir."
        '
        'label
        '
        Me.label.AutoSize = True
        Me.label.BackColor = System.Drawing.Color.White
        Me.label.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label.ForeColor = System.Drawing.Color.Black
        Me.label.Location = New System.Drawing.Point(439, 28)
        Me.label.Name = "label"
        Me.label.Size = New System.Drawing.Size(135, 14)
        Me.label.TabIndex = 0
        Me.label.Text = "será revalidada por:"
        '
        'lab_materia2
        '
        Me.lab_materia2.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.lab_materia2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_materia2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_materia2.ForeColor = System.Drawing.Color.Black
        Me.lab_materia2.Location = New System.Drawing.Point(654, 7)
        Me.lab_materia2.Name = "lab_materia2"
        Me.lab_materia2.Size = New System.Drawing.Size(257, 58)
        Me.lab_materia2.TabIndex = 0
        Me.lab_materia2.Text = "Materia:"
        Me.lab_materia2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(374, 30)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 14)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "MARCADA para inscribir"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.PictureBox3)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.b_cancelar)
        Me.Panel1.Controls.Add(Me.b_inscribir)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label21)
        Me.Panel1.Location = New System.Drawing.Point(-1, 590)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(999, 72)
        Me.Panel1.TabIndex = 3
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.Inscribir
        Me.PictureBox3.Location = New System.Drawing.Point(317, 22)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 7
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.Empalmadas
        Me.PictureBox2.Location = New System.Drawing.Point(158, 21)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Saturadas
        Me.PictureBox1.Location = New System.Drawing.Point(12, 21)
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
        Me.b_cancelar.FlatAppearance.BorderSize = 0
        Me.b_cancelar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_cancelar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold)
        Me.b_cancelar.ForeColor = System.Drawing.Color.White
        Me.b_cancelar.Location = New System.Drawing.Point(881, 7)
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
        Me.b_inscribir.FlatAppearance.BorderSize = 0
        Me.b_inscribir.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.b_inscribir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.b_inscribir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_inscribir.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold)
        Me.b_inscribir.ForeColor = System.Drawing.Color.White
        Me.b_inscribir.Location = New System.Drawing.Point(744, 8)
        Me.b_inscribir.Name = "b_inscribir"
        Me.b_inscribir.Size = New System.Drawing.Size(98, 57)
        Me.b_inscribir.TabIndex = 2
        Me.b_inscribir.Text = "Inscribir"
        Me.b_inscribir.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.lab_materia1)
        Me.Panel2.Controls.Add(Me.label)
        Me.Panel2.Controls.Add(Me.lab_materia2)
        Me.Panel2.Location = New System.Drawing.Point(-1, -2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(999, 73)
        Me.Panel2.TabIndex = 7
        '
        'dgv_confirmar2
        '
        Me.dgv_confirmar2.AllowUserToAddRows = False
        Me.dgv_confirmar2.AllowUserToDeleteRows = False
        Me.dgv_confirmar2.AllowUserToResizeColumns = False
        Me.dgv_confirmar2.AllowUserToResizeRows = False
        Me.dgv_confirmar2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgv_confirmar2.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgv_confirmar2.BackgroundColor = System.Drawing.Color.White
        Me.dgv_confirmar2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgv_confirmar2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_confirmar2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgv_confirmar2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle4.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgv_confirmar2.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgv_confirmar2.GridColor = System.Drawing.Color.DimGray
        Me.dgv_confirmar2.Location = New System.Drawing.Point(2, 389)
        Me.dgv_confirmar2.Name = "dgv_confirmar2"
        Me.dgv_confirmar2.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgv_confirmar2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_confirmar2.Size = New System.Drawing.Size(990, 193)
        Me.dgv_confirmar2.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(352, 370)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(291, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Marcar la materia y presionar el botón inscribir."
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.lab_materia3)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.lab_materia4)
        Me.Panel3.Location = New System.Drawing.Point(-1, 295)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(999, 73)
        Me.Panel3.TabIndex = 7
        '
        'lab_materia3
        '
        Me.lab_materia3.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.lab_materia3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_materia3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_materia3.ForeColor = System.Drawing.Color.Black
        Me.lab_materia3.Location = New System.Drawing.Point(102, 7)
        Me.lab_materia3.Name = "lab_materia3"
        Me.lab_materia3.Size = New System.Drawing.Size(264, 58)
        Me.lab_materia3.TabIndex = 0
        Me.lab_materia3.Text = "Materia:"
        Me.lab_materia3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(439, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(135, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "será revalidada por:"
        '
        'lab_materia4
        '
        Me.lab_materia4.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.lab_materia4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_materia4.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_materia4.ForeColor = System.Drawing.Color.Black
        Me.lab_materia4.Location = New System.Drawing.Point(654, 7)
        Me.lab_materia4.Name = "lab_materia4"
        Me.lab_materia4.Size = New System.Drawing.Size(257, 58)
        Me.lab_materia4.TabIndex = 0
        Me.lab_materia4.Text = "Materia:"
        Me.lab_materia4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FMateriaInscribirxMaterias
        '
        Me.AcceptButton = Me.b_cancelar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(995, 662)
        Me.ControlBox = False
        Me.Controls.Add(Me.dgv_confirmar2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.dgv_confirmar)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Panel1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FMateriaInscribirxMaterias"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Grupos para Inscripción"
        Me.TopMost = True
        CType(Me.dgv_confirmar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.dgv_confirmar2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgv_confirmar As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents b_inscribir As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents lab_materia1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents label As System.Windows.Forms.Label
    Friend WithEvents lab_materia2 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents dgv_confirmar2 As System.Windows.Forms.DataGridView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lab_materia3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lab_materia4 As System.Windows.Forms.Label
End Class
