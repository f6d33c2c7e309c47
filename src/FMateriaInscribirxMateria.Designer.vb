<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMateriaInscribirxMateria
    Inherits System.Windows.Forms.Form

#Region "Código generado por el Diseñador de Windows Forms "
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DGVConfirmar As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents b_inscribir As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents lab_materia1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lbRevPor As System.Windows.Forms.Label
    Friend WithEvents lab_materia2 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents bCancelar As System.Windows.Forms.Button
    Friend WithEvents bRegistrar As System.Windows.Forms.Button
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle650 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle651 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DGVConfirmar = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lab_materia1 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lbRevPor = New System.Windows.Forms.Label()
        Me.lab_materia2 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.b_cancelar = New System.Windows.Forms.Button()
        Me.b_inscribir = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.bCancelar = New System.Windows.Forms.Button()
        Me.bRegistrar = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.DGVConfirmar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DGVConfirmar
        '
        Me.DGVConfirmar.AllowUserToAddRows = False
        Me.DGVConfirmar.AllowUserToDeleteRows = False
        Me.DGVConfirmar.AllowUserToResizeColumns = False
        Me.DGVConfirmar.AllowUserToResizeRows = False
        Me.DGVConfirmar.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGVConfirmar.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DGVConfirmar.BackgroundColor = System.Drawing.Color.White
        Me.DGVConfirmar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGVConfirmar.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        DataGridViewCellStyle650.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle650.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle650.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle650.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle650.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle650.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle650.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVConfirmar.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle650
        Me.DGVConfirmar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle651.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle651.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle651.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle651.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle651.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        DataGridViewCellStyle651.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle651.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle651.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVConfirmar.DefaultCellStyle = DataGridViewCellStyle651
        Me.DGVConfirmar.GridColor = System.Drawing.Color.DimGray
        Me.DGVConfirmar.Location = New System.Drawing.Point(3, 103)
        Me.DGVConfirmar.Name = "DGVConfirmar"
        Me.DGVConfirmar.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGVConfirmar.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVConfirmar.Size = New System.Drawing.Size(1098, 360)
        Me.DGVConfirmar.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(68, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(137, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Materias SATURADAS"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(67, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Materias EMPALMADAS"
        '
        'lab_materia1
        '
        Me.lab_materia1.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.lab_materia1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_materia1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_materia1.ForeColor = System.Drawing.Color.Black
        Me.lab_materia1.Location = New System.Drawing.Point(148, 7)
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
        Me.Label7.Location = New System.Drawing.Point(405, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(295, 16)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Marcar la Materia  y Presionar el botón Inscribir."
        '
        'lbRevPor
        '
        Me.lbRevPor.AutoSize = True
        Me.lbRevPor.BackColor = System.Drawing.Color.White
        Me.lbRevPor.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbRevPor.ForeColor = System.Drawing.Color.Black
        Me.lbRevPor.Location = New System.Drawing.Point(485, 28)
        Me.lbRevPor.Name = "lbRevPor"
        Me.lbRevPor.Size = New System.Drawing.Size(135, 14)
        Me.lbRevPor.TabIndex = 0
        Me.lbRevPor.Text = "será revalidada por:"
        '
        'lab_materia2
        '
        Me.lab_materia2.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.lab_materia2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lab_materia2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_materia2.ForeColor = System.Drawing.Color.Black
        Me.lab_materia2.Location = New System.Drawing.Point(700, 7)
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
        Me.Label8.Location = New System.Drawing.Point(300, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(203, 14)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Materia MARCADA para inscribir"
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
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(26, 93)
        Me.Panel1.TabIndex = 3
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.Inscribir
        Me.PictureBox3.Location = New System.Drawing.Point(243, 14)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 7
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.Empalmadas
        Me.PictureBox2.Location = New System.Drawing.Point(10, 57)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(52, 30)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Saturadas
        Me.PictureBox1.Location = New System.Drawing.Point(12, 14)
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
        Me.b_cancelar.Location = New System.Drawing.Point(966, 22)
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
        Me.b_inscribir.Location = New System.Drawing.Point(829, 23)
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
        Me.Panel2.Controls.Add(Me.lbRevPor)
        Me.Panel2.Controls.Add(Me.lab_materia2)
        Me.Panel2.Location = New System.Drawing.Point(-1, -2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1109, 73)
        Me.Panel2.TabIndex = 7
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 468)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainer1.Panel1Collapsed = True
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.bCancelar)
        Me.SplitContainer1.Panel2.Controls.Add(Me.bRegistrar)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label9)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label10)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label6)
        Me.SplitContainer1.Size = New System.Drawing.Size(1108, 93)
        Me.SplitContainer1.SplitterDistance = 26
        Me.SplitContainer1.TabIndex = 8
        '
        'bCancelar
        '
        Me.bCancelar.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.bCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bCancelar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bCancelar.ForeColor = System.Drawing.Color.Red
        Me.bCancelar.Location = New System.Drawing.Point(978, 32)
        Me.bCancelar.Name = "bCancelar"
        Me.bCancelar.Size = New System.Drawing.Size(82, 31)
        Me.bCancelar.TabIndex = 1
        Me.bCancelar.Text = "Cancelar"
        Me.bCancelar.UseVisualStyleBackColor = True
        '
        'bRegistrar
        '
        Me.bRegistrar.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.bRegistrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bRegistrar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bRegistrar.ForeColor = System.Drawing.Color.Blue
        Me.bRegistrar.Location = New System.Drawing.Point(817, 33)
        Me.bRegistrar.Name = "bRegistrar"
        Me.bRegistrar.Size = New System.Drawing.Size(82, 31)
        Me.bRegistrar.TabIndex = 1
        Me.bRegistrar.Text = "Registrar"
        Me.bRegistrar.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(49, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(111, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "MATERIA MARCADA"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(49, 65)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(139, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "MATERIAS EMPALMADAS"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(49, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(131, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "MATERIAS SATURADAS"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Orange
        Me.Label9.Location = New System.Drawing.Point(34, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(111, 17)
        Me.Label9.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Red
        Me.Label10.Location = New System.Drawing.Point(34, 66)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(111, 17)
        Me.Label10.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.LightGray
        Me.Label6.Location = New System.Drawing.Point(34, 41)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 17)
        Me.Label6.TabIndex = 0
        '
        'FMateriaInscribirxMateria
        '
        Me.AcceptButton = Me.b_cancelar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1105, 564)
        Me.ControlBox = False
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.DGVConfirmar)
        Me.Controls.Add(Me.Label7)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1125, 607)
        Me.MinimizeBox = False
        Me.Name = "FMateriaInscribirxMateria"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Grupos para Inscripción"
        Me.TopMost = True
        CType(Me.DGVConfirmar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
