Public Class CrearCSR
    Dim fic As String = "C:\tmp\temporal.pem"
    Dim archivotemp As String = "C:\tmp\archivotemp.txt"
    Dim rutaactual As String
    Public Sub New()
        ' InitializeComponent se llama obligatoriamente a la llamada del Diseñador.
        InitializeComponent()
        ' Agregue código de inicialización después de la llamada a InitializeComponent.
    End Sub
    Private FriendlyName As String

    Private Shared Function NombreParaComando(nombre As String) As String
        If nombre Is Nothing Then
            Return ""
        End If
        Return Replace(Replace(Replace(Replace(nombre, """", ""), "%", ""), vbCr, ""), vbLf, "")
    End Function

    Private Sub VerificarCamposVacios()
        MsgBox("Está intentando generar una solicitud con campos vacios que son requeridos. Por favor llene todos los campos solicitados de la sección.", MsgBoxStyle.Information, "Campos Vacios!")
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        'Finaliza la ejecución de la Aplicación
        Me.Close()
    End Sub

    Private Sub CrearCSR_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        txtGuardarEn.Text = My.Computer.FileSystem.SpecialDirectories.Desktop

        'Creando directorio de trabajo
        Try
            If System.IO.Directory.Exists("C:\tmp") = False Then
                My.Computer.FileSystem.CreateDirectory("C:\tmp")
            End If

        Catch ex As Exception
            MsgBox("Error. No se pudo crear el directorio temporal. Por favor verifique que tenga permisos de escritura en C:\" + ex.Message, MsgBoxStyle.Critical, "Error de permisos en C:\")
            Me.Close()
            Exit Sub
        End Try

        Using sw As New System.IO.StreamWriter(fic)
            sw.Flush()
            sw.Close()
        End Using

        rutaactual = My.Computer.FileSystem.CurrentDirectory
    End Sub


    Private Sub btnAbrirKey_Click_1(sender As Object, e As EventArgs) Handles btnAbrirKey.Click
        Dim ruta_a_ssl_key As String = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + "\PrilaRel\"

        abrirArchivo.Filter = "Llave Privada|*.key"
        abrirArchivo.InitialDirectory = ruta_a_ssl_key

        '// Si aceptan el Dialogo, cargar la información del certificado seleccionado...'
        If abrirArchivo.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtRutaKey.Text = abrirArchivo.FileName
        End If

    End Sub

    Private Sub btnAbrirPEM_Click_1(sender As Object, e As EventArgs) Handles btnAbrirPEM.Click

        Dim comando As String
        Dim linea As String
        Dim olines As String() = {""}
        Dim ol As String

        abrirArchivo.Filter = "Archivo PEM|*.pem"

        If abrirArchivo.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtRutaPEM.Text = abrirArchivo.FileName
        Else
            Exit Sub
        End If

        txtClavePEM.Enabled = False
        btnAbrirKey.Enabled = False
        btnGeneraP12.Enabled = False
        btnAbrirPEM.Enabled = False

        'Obtiene los datos de la ruta del PEM y los guarda en el archivo temporal
        comando = "set OPENSSL_CONF=" + rutaactual + "\openssl.cnf && " + _
        "openssl x509 -noout -in """ + txtRutaPEM.Text + """ -subject > """ + archivotemp + """"

        Try
            Shell("cmd.exe /c " + comando, AppWinStyle.MinimizedFocus, True)
            'Espera 3 segundos y momento para asegurar que el archivo temporal fue correctamente creado.
            System.Threading.Thread.Sleep(3000)
        Catch ex As Exception
            MsgBox("Error " + ex.Message, MsgBoxStyle.Critical, "Error al abrir el .PEM")
            Exit Sub
        End Try

        Try
            ' Then Read it from the file.
            Using sr As New System.IO.StreamReader(archivotemp)
                linea = sr.ReadToEnd()
            End Using

        Catch ex As Exception
            FriendlyName = InputBox("No se encontró el Alias del certificado. Introduzca el nombre del usuario, Empresa o sitio web", "No se encontró Alias")
            txtClavePEM.Enabled = True
            btnAbrirKey.Enabled = True
            btnGeneraP12.Enabled = True
            btnAbrirPEM.Enabled = True
            Exit Sub
        End Try

        'Detección para cadena de Sub con separador "/"
        If InStr(linea, "/") <> 0 Then
            olines = linea.Split(New Char() {"/"c})

            'Detección para cadena de Subject con separador ","
        Else
            If InStr(linea, ",") <> 0 Then
                olines = linea.Split(New Char() {","c})

            Else
                olines(0) = linea
            End If
        End If

        For Each ol In olines
            If InStr(ol, "CN=") Or InStr(ol, "CN =") Then
                Dim name() As String = ol.Split(New Char() {"="c})
                FriendlyName = name(name.Length - 1).Trim()
            End If
        Next

        txtClavePEM.Enabled = True
        btnAbrirKey.Enabled = True
        btnGeneraP12.Enabled = True
        btnAbrirPEM.Enabled = True

    End Sub

    Private Sub btnGuardarEn_Click(sender As Object, e As EventArgs) Handles btnGuardarEn.Click
        If dlgGuardarEn.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            txtGuardarEn.Text = dlgGuardarEn.SelectedPath
        End If
    End Sub

    Private Sub btnGeneraP12_Click_1(sender As Object, e As EventArgs) Handles btnGeneraP12.Click

        Dim comando As String
        Dim PEMPFX As String
        Dim archivoCrt As String
        Dim rutaCarpetaPfx As String
        Dim archivoPem As String

        'Lee el certificado de servidor intermedio que se encuentra en el directorio actual al cargar,
        'ya que el diálogo de archivos puede cambiarlo...
        Try
            ' Then Read it from the file.
            Using sr As New System.IO.StreamReader(System.IO.Path.Combine(rutaactual, "cert.crt"))
                archivoCrt = sr.ReadToEnd()
            End Using

        Catch ex As Exception
            MsgBox("El certificado no se pudo leer o no existe", MsgBoxStyle.Exclamation, "Error al leer la cadena de confianza")
            Exit Sub
        End Try

        'Lee el archivo .PEM
        Try
            ' Then Read it from the file.
            Using sr As New System.IO.StreamReader(txtRutaPEM.Text)
                archivoPem = sr.ReadToEnd()
            End Using

        Catch ex As Exception
            MsgBox("El certificado  de Usuario no se pudo leer o no existe", MsgBoxStyle.Exclamation, "Error al leer el .PEM")
            Exit Sub
        End Try

        'crea el archivo PFX
        Dim Pfx As New System.IO.StreamWriter(fic, True)

        If txtRutaKey.Text = "" Then
            Pfx.Close()
            VerificarCamposVacios()
        Else
            If txtRutaPEM.Text = "" Then
                Pfx.Close()
                VerificarCamposVacios()
            Else
                If txtGuardarEn.Text = "" Then
                    Pfx.Close()
                    VerificarCamposVacios()
                Else

                    'Escribe el .PEM y el certificado de Servidor en el archivo PFX temporal
                    ' Then write out the contents using the same file.
                    Try
                        Pfx.WriteLine(archivoPem)
                        Pfx.WriteLine(archivoCrt)
                        Pfx.Close()
                    Catch ex As Exception
                        MsgBox("No se pudo escribir el archivo temporal", MsgBoxStyle.Exclamation, "Error integrando el .PEM")
                        Exit Sub
                    End Try

                    '///Elimina el archivo antes de empezar
                    PEMPFX = "Certificado.pfx"

                    rutaCarpetaPfx = txtGuardarEn.Text + "\" + PEMPFX

                    If System.IO.File.Exists(rutaCarpetaPfx) Then
                        System.IO.File.Delete(rutaCarpetaPfx)
                    End If

                    'La clave se pasa a OpenSSL por variable de entorno
                    Environment.SetEnvironmentVariable("PFX_CLAVE", txtClavePEM.Text)

                    comando = "set OPENSSL_CONF=" + rutaactual + "\openssl.cnf && " + _
                    "set RANDFILE=" + rutaactual + "\.rand &&" + _
                    "openssl pkcs12 -export" + _
                    " -in """ + fic + """ -inkey """ + txtRutaKey.Text + """ -name """ + NombreParaComando(FriendlyName) + """ -out """ + rutaCarpetaPfx + """" + _
                    " -password " + If(txtClavePEM.Text = "", "pass:", "env:PFX_CLAVE")

                    'Prueba del comando final:
                    MsgBox(comando)

                    Try
                        Shell("cmd.exe /c " + comando, AppWinStyle.MinimizedFocus, True)
                        'Espera 3 segundos y momento para asegurar que el archivo temporal fue correctamente creado.
                        System.Threading.Thread.Sleep(3000)
                    Catch ex As Exception
                        MsgBox("Error" + ex.Message, MsgBoxStyle.Critical, "Error al crear certificado")
                        Exit Sub
                    End Try

                    Environment.SetEnvironmentVariable("PFX_CLAVE", Nothing)

                    ' resultado del comando CSR, hacer una validación corta para determinar si se generó exitosamente
                    If System.IO.File.Exists(rutaCarpetaPfx) Then
                        MsgBox("El certificado se creó y se movió a la carpeta seleccionada.", MsgBoxStyle.Information, "¡Certificado creado exitosamente!")
                    Else
                        MsgBox("Hubo problemas en la creación del certificado. Por favor contacte al Administrador.", MsgBoxStyle.Exclamation, "Error al crear certificado")
                    End If

                    '//Borra el archivo temporal
                    If System.IO.File.Exists(fic) Then
                        System.IO.File.Delete(fic)
                    End If

                End If
            End If
        End If

    End Sub
End Class
