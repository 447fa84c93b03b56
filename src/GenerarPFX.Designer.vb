<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class GenerarPFX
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento.
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GenerarPFX))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.abrirArchivo = New System.Windows.Forms.OpenFileDialog()
        Me.dlgGuardarEn = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtClavePEM = New System.Windows.Forms.TextBox()
        Me.btnGuardarEn = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtGuardarEn = New System.Windows.Forms.TextBox()
        Me.txtRutaKey = New System.Windows.Forms.TextBox()
        Me.btnGeneraP12 = New System.Windows.Forms.Button()
        Me.txtRutaPEM = New System.Windows.Forms.TextBox()
        Me.btnAbrirPEM = New System.Windows.Forms.Button()
        Me.lblLlavePrivada = New System.Windows.Forms.Label()
        Me.btnAbrirKey = New System.Windows.Forms.Button()
        Me.lblPem = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(-1, 338)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(250, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = " © Este programa es propiedad de Renlalor SCD S.A."
        '
        'btnSalir
        '
        Me.btnSalir.Image = My.Resources.Resources.Salir
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSalir.Location = New System.Drawing.Point(304, 306)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(156, 42)
        Me.btnSalir.TabIndex = 13
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'abrirArchivo
        '
        Me.abrirArchivo.InitialDirectory = "Desktop"
        '
        'dlgGuardarEn
        '
        Me.dlgGuardarEn.Description = "Seleccionar Carpeta de destino"
        Me.dlgGuardarEn.RootFolder = System.Environment.SpecialFolder.MyComputer
        Me.dlgGuardarEn.SelectedPath = "D:\Users\Desarrollo\Desktop"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtClavePEM)
        Me.GroupBox1.Controls.Add(Me.btnGuardarEn)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtGuardarEn)
        Me.GroupBox1.Controls.Add(Me.txtRutaKey)
        Me.GroupBox1.Controls.Add(Me.btnGeneraP12)
        Me.GroupBox1.Controls.Add(Me.txtRutaPEM)
        Me.GroupBox1.Controls.Add(Me.btnAbrirPEM)
        Me.GroupBox1.Controls.Add(Me.lblLlavePrivada)
        Me.GroupBox1.Controls.Add(Me.btnAbrirKey)
        Me.GroupBox1.Controls.Add(Me.lblPem)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(454, 155)
        Me.GroupBox1.TabIndex = 29
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Generar Certificado PFX"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(87, 133)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(200, 13)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "*Escriba la clave que recibió en el correo"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(24, 115)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Clave del PEM *"
        '
        'txtClavePEM
        '
        Me.txtClavePEM.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClavePEM.Location = New System.Drawing.Point(114, 108)
        Me.txtClavePEM.Name = "txtClavePEM"
        Me.txtClavePEM.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtClavePEM.Size = New System.Drawing.Size(169, 22)
        Me.txtClavePEM.TabIndex = 27
        '
        'btnGuardarEn
        '
        Me.btnGuardarEn.Location = New System.Drawing.Point(366, 80)
        Me.btnGuardarEn.Name = "btnGuardarEn"
        Me.btnGuardarEn.Size = New System.Drawing.Size(82, 23)
        Me.btnGuardarEn.TabIndex = 26
        Me.btnGuardarEn.Text = "Guardar en..."
        Me.btnGuardarEn.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(42, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Guardar en:"
        '
        'txtGuardarEn
        '
        Me.txtGuardarEn.Enabled = False
        Me.txtGuardarEn.Location = New System.Drawing.Point(114, 81)
        Me.txtGuardarEn.Name = "txtGuardarEn"
        Me.txtGuardarEn.Size = New System.Drawing.Size(246, 20)
        Me.txtGuardarEn.TabIndex = 24
        '
        'txtRutaKey
        '
        Me.txtRutaKey.Enabled = False
        Me.txtRutaKey.Location = New System.Drawing.Point(114, 24)
        Me.txtRutaKey.Name = "txtRutaKey"
        Me.txtRutaKey.Size = New System.Drawing.Size(246, 20)
        Me.txtRutaKey.TabIndex = 17
        '
        'btnGeneraP12
        '
        Me.btnGeneraP12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGeneraP12.Location = New System.Drawing.Point(292, 107)
        Me.btnGeneraP12.Name = "btnGeneraP12"
        Me.btnGeneraP12.Size = New System.Drawing.Size(156, 43)
        Me.btnGeneraP12.TabIndex = 23
        Me.btnGeneraP12.Text = "Generar PFX"
        Me.btnGeneraP12.UseVisualStyleBackColor = True
        '
        'txtRutaPEM
        '
        Me.txtRutaPEM.Enabled = False
        Me.txtRutaPEM.Location = New System.Drawing.Point(114, 54)
        Me.txtRutaPEM.Name = "txtRutaPEM"
        Me.txtRutaPEM.Size = New System.Drawing.Size(246, 20)
        Me.txtRutaPEM.TabIndex = 18
        '
        'btnAbrirPEM
        '
        Me.btnAbrirPEM.Location = New System.Drawing.Point(366, 52)
        Me.btnAbrirPEM.Name = "btnAbrirPEM"
        Me.btnAbrirPEM.Size = New System.Drawing.Size(82, 23)
        Me.btnAbrirPEM.TabIndex = 22
        Me.btnAbrirPEM.Text = "Examinar..."
        Me.btnAbrirPEM.UseVisualStyleBackColor = True
        '
        'lblLlavePrivada
        '
        Me.lblLlavePrivada.AutoSize = True
        Me.lblLlavePrivada.Location = New System.Drawing.Point(36, 28)
        Me.lblLlavePrivada.Name = "lblLlavePrivada"
        Me.lblLlavePrivada.Size = New System.Drawing.Size(72, 13)
        Me.lblLlavePrivada.TabIndex = 19
        Me.lblLlavePrivada.Text = "Llave Privada"
        '
        'btnAbrirKey
        '
        Me.btnAbrirKey.Location = New System.Drawing.Point(366, 22)
        Me.btnAbrirKey.Name = "btnAbrirKey"
        Me.btnAbrirKey.Size = New System.Drawing.Size(82, 23)
        Me.btnAbrirKey.TabIndex = 21
        Me.btnAbrirKey.Text = "Examinar..."
        Me.btnAbrirKey.UseVisualStyleBackColor = True
        '
        'lblPem
        '
        Me.lblPem.AutoSize = True
        Me.lblPem.Location = New System.Drawing.Point(36, 58)
        Me.lblPem.Name = "lblPem"
        Me.lblPem.Size = New System.Drawing.Size(69, 13)
        Me.lblPem.TabIndex = 20
        Me.lblPem.Text = "Archivo PEM"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 183)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(270, 108)
        Me.PictureBox1.TabIndex = 30
        Me.PictureBox1.TabStop = False
        '
        'GenerarPFX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(475, 360)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSalir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "GenerarPFX"
        Me.Text = "Generar PFX - Renlalor SCD S.A."
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSalir As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents abrirArchivo As OpenFileDialog
    Friend WithEvents dlgGuardarEn As FolderBrowserDialog
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtClavePEM As TextBox
    Friend WithEvents btnGuardarEn As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents txtGuardarEn As TextBox
    Friend WithEvents txtRutaKey As TextBox
    Friend WithEvents btnGeneraP12 As Button
    Friend WithEvents txtRutaPEM As TextBox
    Friend WithEvents btnAbrirPEM As Button
    Friend WithEvents lblLlavePrivada As Label
    Friend WithEvents btnAbrirKey As Button
    Friend WithEvents lblPem As Label
    Friend WithEvents PictureBox1 As PictureBox
End Class
