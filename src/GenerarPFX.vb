' Builds a PKCS#12 (.pfx) file from a PEM certificate and a private key by running openssl as a
' child process. On load it empties a temporary PEM, makes the output folder and records the
' current directory. Choosing the PEM runs openssl x509 through cmd to read the subject and issuer
' CNs into fields. Generating writes the root and intermediate certificates chosen by the issuer
' CN into the temporary PEM, then the user's PEM, and runs openssl pkcs12 with the key. The PEM
' must be chosen before generating, because issuer and FriendlyName are set only then.
Imports System.IO

Public Class GenerarPFX
    ''' <summary>
    ''' Temporary PEM that collects the chain. Load and each generation empty it, generaChain
    ''' appends to it, and it is deleted after an openssl run that raised no exception.
    ''' </summary>
    Dim fic As String = "C:\tmp\temporal.pem"
    Dim rutaactual As String
    ''' <summary>
    ''' Subject CN of the chosen PEM. It is passed to openssl as -name and labels the last
    ''' generaChain call.
    ''' </summary>
    Dim FriendlyName As String
    Dim certificado As String
    ''' <summary>
    ''' Issuer CN of the chosen PEM. Its exact text picks which intermediate certificates go into
    ''' the chain.
    ''' </summary>
    Dim issuer As String
    ''' <summary>
    ''' Holds the last command line built, shared by pedirDN and the generate handler.
    ''' </summary>
    Dim cadenaComando As String
    ''' <summary>
    ''' Default output folder, shown in txtGuardarEn at load and created there if missing.
    ''' </summary>
    Dim RutaDesktop As String = My.Computer.FileSystem.SpecialDirectories.Desktop & "\Solicitudes Certificados Renlalor\"
    ''' <summary>
    ''' Shows the warning and nothing else, so the caller must stop on its own.
    ''' </summary>
    Private Sub VerificarCamposVacios()

        MsgBox("Está intentando generar una solicitud con campos vacios que son requeridos. Por favor llene todos los campos solicitados de la sección.", MsgBoxStyle.Information, "Campos Vacios!")
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub GenerarPFX_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtGuardarEn.Text = RutaDesktop
        If (Not System.IO.Directory.Exists("C:\tmp")) Then
            Try
                My.Computer.FileSystem.CreateDirectory("C:\tmp")
            Catch ex As Exception
                MsgBox("Error. No se pudo crear el directorio temporal. Por favor verifique que tenga permisos de escritura en C:\" & ex.Message, vbCritical, "Error de permisos en C:\")
                Me.Close()
                Exit Sub
            End Try
        End If

        ' Opening a StreamWriter on fic creates the file or truncates it, so no leftover content
        ' from an earlier run reaches the chain.
        Using objWriter As New System.IO.StreamWriter(fic)
            objWriter.Flush()
            objWriter.Close()
        End Using

        If (Not System.IO.Directory.Exists(RutaDesktop)) Then
            Try
                My.Computer.FileSystem.CreateDirectory(RutaDesktop)
            Catch ex As Exception
                MsgBox("Error. No se pudo crear la carpeta para el certificado. Por favor verifique con su Administrador que tenga los permisos de escritura en Escritorio" & ex.Message, vbCritical, "Error de permisos en C:\")
                Me.Close()
                Exit Sub
            End Try
        End If


        ' Relative chain files, openssl.cnf and .rand all resolve against this directory, captured
        ' before any dialog has run.
        rutaactual = My.Computer.FileSystem.CurrentDirectory

    End Sub


    ''' <summary>
    ''' Only fills txtRutaKey. The key is read by openssl when generating.
    ''' </summary>
    Private Sub btnAbrirKey_Click_1(sender As Object, e As EventArgs) Handles btnAbrirKey.Click
        Dim rutaKeys As String
        rutaKeys = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + "\RenlalorSCD\"
        abrirArchivo.Filter = "Llave Privada|*.key"
        abrirArchivo.InitialDirectory = rutaKeys
        If abrirArchivo.ShowDialog = DialogResult.OK Then

            txtRutaKey.Text = abrirArchivo.FileName
        End If
    End Sub

    Private Sub btnAbrirPEM_Click_1(sender As Object, e As EventArgs) Handles btnAbrirPEM.Click

        abrirArchivo.Filter = "Archivo PEM|*.pem"

        ' If the dialog is cancelled, the two lookups below still run on whatever path txtRutaPEM
        ' already holds.
        If abrirArchivo.ShowDialog = DialogResult.OK Then

            txtRutaPEM.Text = abrirArchivo.FileName
        End If

        ' The two openssl lookups run synchronously, and these controls stay disabled until both
        ' CNs are stored.
        txtClavePEM.Enabled = False
        btnAbrirKey.Enabled = False
        btnGeneraP12.Enabled = False
        btnAbrirPEM.Enabled = False

        'Pedimos FriendlyName
        FriendlyName = pedirDN("subject")

        'Pedimos Issuer
        issuer = pedirDN("issuer")

        txtClavePEM.Enabled = True
        btnAbrirKey.Enabled = True
        btnGeneraP12.Enabled = True
        btnAbrirPEM.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs openssl x509 -noout -subject or -issuer through cmd, with OPENSSL_CONF set in the same
    ''' shell. It returns the CN obtenerCN finds in that output, or "" when openssl printed nothing
    ''' usable.
    ''' </summary>
    Public Function pedirDN(ByVal dnObtener As String) As String
        cadenaComando = "set OPENSSL_CONF=""" & rutaactual & "\openssl.cnf"" && openssl x509 -noout -in """ & txtRutaPEM.Text & """ -" & dnObtener
        Return obtenerCN(EjecutarComando(cadenaComando))
    End Function

    Private Sub btnGuardarEn_Click(sender As Object, e As EventArgs) Handles btnGuardarEn.Click

        If dlgGuardarEn.ShowDialog = DialogResult.OK Then
            txtGuardarEn.Text = dlgGuardarEn.SelectedPath

        End If
    End Sub

    ''' <summary>
    ''' Returns the text after the last "=" of the last comma-separated piece that contains "CN="
    ''' or "CN =". For example, "issuer=C = CR, CN = Foo" and "issuer=CN = Foo" give "Foo". It
    ''' returns "" when no piece has a CN.
    ''' </summary>
    Public Function obtenerCN(ByVal cadenatemporal As String) As String
        Dim arreglo As String()
        Dim arreglo2 As String()
        Dim texto As String = ""
        arreglo = cadenatemporal.Split(",")

        For Each elemento As String In arreglo
            ' InStr returns the position or 0, and Or combines the two numbers. Any nonzero result
            ' counts as a match, and a later match overwrites texto.
            If InStr(elemento, "CN=") Or InStr(elemento, "CN =") Then
                ' Only the text after the last "=" is kept. For example, the piece " CN = a=b"
                ' yields "b".
                arreglo2 = elemento.Split("=")
                texto = arreglo2(arreglo2.Length - 1)
                texto = texto.Trim()
            End If
        Next

        Return texto
    End Function

    ''' <summary>
    ''' Goes through cmd /c so that "set ... &amp;&amp; openssl ..." works as one line. Only
    ''' standard output is captured, so a failing command returns whatever it printed there, often
    ''' "".
    ''' </summary>
    Public Function EjecutarComando(ByVal comando As String) As String
        Dim processStartInfo As New ProcessStartInfo() With {
        .FileName = "cmd.exe",
        .Arguments = "/c " + comando,
        .RedirectStandardOutput = True,
        .UseShellExecute = False,
        .CreateNoWindow = True
    }

        Using cmd As New Process()
            cmd.StartInfo = processStartInfo
            cmd.Start()

            ' Standard output is read to the end before WaitForExit, so a child that fills the
            ' pipe cannot block both processes.
            Dim salida As String = cmd.StandardOutput.ReadToEnd()

            cmd.WaitForExit()

            Return salida
        End Using
    End Function

    ''' <summary>
    ''' Appends the whole of fileCert to the temporary PEM. clase is used only in the error message.
    ''' A relative name such as Raiz.crt resolves against rutaactual, the directory current at load,
    ''' as the file dialogs may change the current directory.
    ''' </summary>
    Public Function generaChain(ByVal fileCert As String, ByVal clase As String) As Boolean
        Try
            Using leerArchivo As New System.IO.StreamReader(Path.Combine(rutaactual, fileCert))
                certificado = leerArchivo.ReadToEnd
                MsgBox("Leyendo el certificado " & fileCert)
            End Using
        Catch ex As Exception
            MsgBox("Error al leer el certificado " & clase & ": " & ex.Message)
            Return False
        End Try
        Try
            ' Opened with append set to True. WriteLine ends each certificate with a newline so
            ' the PEM blocks stay separated.
            Dim objWriter2 As New System.IO.StreamWriter(fic, True)
            objWriter2.WriteLine(certificado)
            objWriter2.Dispose()
        Catch ex As Exception
            MsgBox("Error al escribir en la carpeta temporal")
            Return False
        End Try
        Return True


    End Function

    ''' <summary>
    ''' Quotes one argument so the Windows command-line parser gives it back unchanged. Backslashes
    ''' count as literal unless they come before a quote, so runs before a quote are doubled plus
    ''' one and a trailing run is doubled before the closing quote. For example, C:\my dir\ becomes
    ''' "C:\my dir\\". An empty argument, or one that holds a backslash, is quoted too: Mono splits
    ''' Arguments with shell rules, where an unquoted backslash escapes the next character.
    ''' </summary>
    Private Function CitarArgumento(ByVal argumento As String) As String
        If argumento <> "" AndAlso argumento.IndexOfAny({" "c, ControlChars.Tab, ControlChars.Lf, ControlChars.Cr, """"c, "\"c}) < 0 Then
            Return argumento
        End If
        Dim sb As New System.Text.StringBuilder("""")
        Dim barras As Integer = 0
        For Each c As Char In argumento
            If c = "\"c Then
                barras += 1
            ElseIf c = """"c Then
                ' A quote takes its preceding backslashes doubled plus one. For example, a\"b is
                ' emitted inside quotes as a\\\"b.
                sb.Append("\"c, barras * 2 + 1)
                sb.Append(c)
                barras = 0
            Else
                ' Backslashes not followed by a quote pass through unchanged.
                sb.Append("\"c, barras)
                sb.Append(c)
                barras = 0
            End If
        Next
        sb.Append("\"c, barras * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Twelve digits from year to minute, used to make output names distinct.
    ''' </summary>
    Private Function cadenaFecha() As String
        Return DateTime.Now.ToString("yyyyMMddHHmm")
    End Function

    Private Sub btnGeneraP12_Click_1(sender As Object, e As EventArgs) Handles btnGeneraP12.Click
        ' Only the three path fields are required. An empty password is handled further down.
        If txtRutaKey.Text = "" Or txtRutaPEM.Text = "" Or txtGuardarEn.Text = "" Then
            VerificarCamposVacios()
            Exit Sub
        End If


        Dim resultadoChain As Boolean
        ' Order in the temporary PEM is root, then intermediates, then the issued certificate
        ' last. Each step appends, and the first failure stops before the PFX is built. It is
        ' emptied first, as a try that stopped midway leaves what it appended.
        File.WriteAllText(fic, "")
        resultadoChain = generaChain("Raiz.crt", "Clase Raiz")
        If resultadoChain = False Then
            Exit Sub
        End If

        ' The CN must match exactly. The v2 Class III variants add ClaseIII.crt and the v3 ones
        ' add ClaseIIIv2.crt before their own intermediate. The Class II variants add a single
        ' file.
        If issuer = "CA RENLALOR SCD S.A. Clase II v2" Then

            resultadoChain = generaChain("ClaseIIv2.crt", issuer)
            If resultadoChain = False Then Exit Sub

        ElseIf issuer = "CA RENLALOR SCD S.A. Clase III FNA v2" Then

            resultadoChain = generaChain("ClaseIII.crt", "Clase III")
            If resultadoChain = False Then Exit Sub

            resultadoChain = generaChain("ClaseIIIFNAv2.crt", issuer)
            If resultadoChain = False Then Exit Sub

        ElseIf issuer = "CA RENLALOR SCD S.A. Clase III SYC v2" Then

            resultadoChain = generaChain("ClaseIII.crt", "Clase III")
            If resultadoChain = False Then Exit Sub

            resultadoChain = generaChain("ClaseIIISYCv2.crt", issuer)
            If resultadoChain = False Then Exit Sub

        ElseIf issuer = "CA RENLALOR SCD S.A. Clase III ESP v2" Then

            resultadoChain = generaChain("ClaseIII.crt", "Clase III")
            If resultadoChain = False Then Exit Sub

            resultadoChain = generaChain("ClaseIIIESPv2.crt", issuer)
            If resultadoChain = False Then Exit Sub

        ElseIf issuer = "CA RENLALOR SCD S.A. Clase II v3" Then

            resultadoChain = generaChain("ClaseIIv3.crt", issuer)
            If resultadoChain = False Then Exit Sub

        ElseIf issuer = "CA RENLALOR SCD S.A. Clase III FNA v3" Then

            resultadoChain = generaChain("ClaseIIIv2.crt", "Clase III v2")
            If resultadoChain = False Then Exit Sub

            resultadoChain = generaChain("ClaseIIIFNAv3.crt", issuer)
            If resultadoChain = False Then Exit Sub

        ElseIf issuer = "CA RENLALOR SCD S.A. Clase III SYC v3" Then

            resultadoChain = generaChain("ClaseIIIv2.crt", "Clase III v2")
            If resultadoChain = False Then Exit Sub

            resultadoChain = generaChain("ClaseIIISYCv3.crt", issuer)
            If resultadoChain = False Then Exit Sub

        ElseIf issuer = "CA RENLALOR SCD S.A. Clase III ESP v3" Then

            resultadoChain = generaChain("ClaseIIIv2.crt", "Clase III v2")
            If resultadoChain = False Then Exit Sub

            resultadoChain = generaChain("ClaseIIIESPv3.crt", issuer)
            If resultadoChain = False Then Exit Sub

        Else
            ' Also reached when issuer is "" or Nothing, for example when no PEM was chosen.
            MsgBox("No se encuentra la cadena de certificación especificada para """ & issuer & """")
            Exit Sub
        End If

        ' The chosen PEM path is absolute, so Path.Combine in generaChain returns it unchanged
        ' instead of joining it to rutaactual.
        resultadoChain = generaChain(txtRutaPEM.Text, FriendlyName)
        If resultadoChain = False Then Exit Sub


        Dim rutaCertificadoFinal As String

        MsgBox("pasó por aqui")

        Dim fileCertFinal As String = "Certificado" & cadenaFecha() & ".pfx"

        ' The folder from txtGuardarEn joined with the timestamped name, for example Certificado
        ' followed by twelve digits and .pfx.
        rutaCertificadoFinal = txtGuardarEn.Text & "\" & fileCertFinal

        'La clave se pasa por variable de entorno para que no aparezca en la línea de comandos
        Environment.SetEnvironmentVariable("CLAVE_PFX", txtClavePEM.Text)
        ' With no password, "pass:" exports under an empty password. Otherwise openssl reads it
        ' from CLAVE_PFX, which is set before the ProcessStartInfo below copies this process's
        ' environment.
        Dim origenClave As String = If(txtClavePEM.Text = "", "pass:", "env:CLAVE_PFX")

        Dim argumentos As String() = {"pkcs12", "-export", "-in", fic, "-inkey", txtRutaKey.Text, "-name", FriendlyName, "-out", rutaCertificadoFinal, "-password", origenClave}
        ' Every argument is quoted separately with CitarArgumento, so paths and a friendly name
        ' that hold spaces or quotes reach openssl as single arguments.
        Dim lineaArgumentos As String = String.Join(" ", Array.ConvertAll(Of String, String)(argumentos, AddressOf CitarArgumento))

        ' Built only for the message below. It shows env:CLAVE_PFX, never the password itself.
        cadenaComando = "openssl " & lineaArgumentos

        MsgBox(cadenaComando)

        Dim codigoSalida As Integer
        Try
            ' Runs openssl directly rather than through cmd, so the quoting above is parsed only
            ' by openssl's own argument parser.
            Dim inicioOpenSSL As New ProcessStartInfo() With {
                .FileName = "openssl",
                .Arguments = lineaArgumentos,
                .RedirectStandardOutput = True,
                .UseShellExecute = False,
                .CreateNoWindow = True
            }
            ' OPENSSL_CONF and RANDFILE are set on this child's environment only, pointing into
            ' the directory recorded at load.
            inicioOpenSSL.EnvironmentVariables("OPENSSL_CONF") = rutaactual & "\openssl.cnf"
            inicioOpenSSL.EnvironmentVariables("RANDFILE") = rutaactual & "\.rand"

            Using proceso As New Process()
                proceso.StartInfo = inicioOpenSSL
                proceso.Start()
                ' Output is drained before waiting for exit, and the exit code is kept for the
                ' success check below.
                proceso.StandardOutput.ReadToEnd()
                proceso.WaitForExit()
                codigoSalida = proceso.ExitCode
            End Using

            Threading.Thread.Sleep(3000)
        Catch ex As Exception
            MsgBox("Error" & ex.Message, vbCritical, "Error al crear certificado")
            Exit Sub
        Finally
            ' Runs whether or not starting openssl failed, so the password is removed from this
            ' process's environment after every attempt.
            Environment.SetEnvironmentVariable("CLAVE_PFX", Nothing)
        End Try

        ' Success needs openssl to end with 0 and the output file to exist: a PFX made earlier in
        ' the same minute has the same name.
        If codigoSalida = 0 AndAlso File.Exists(rutaCertificadoFinal) Then

            MsgBox("El certificado se creó y se movió a la carpeta seleccionada.", vbInformation + vbOKOnly, "¡Certificado creado exitosamente!")
        Else
            MsgBox("Hubo problemas en la creación del certificado. Por favor contacte a Soporte.", vbExclamation, "Error al crear certificado")
        End If

        ' The catch path above exits before this point and leaves fic in place. Load and the next
        ' generation empty it again.
        If File.Exists(fic) Then
            File.Delete(fic)
        End If

    End Sub
End Class
