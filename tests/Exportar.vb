Imports System.Text.RegularExpressions

''' <summary>
''' Reading the PEM and "Generar PFX". Each test has a folder of its own, where stubs/ca publishes the
''' chain and issues the user's key and PEM; the program starts in it, as it reads the chain from the
''' directory current at its start, and exports into its folder Destino.
''' </summary>
Public Class ExportarTests
    Implements IDisposable

    Private ReadOnly carpeta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly destino As String = Path.Combine(carpeta, "Destino")
    Private ReadOnly anterior As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(destino)
        Correr("ca", "cadena", carpeta)
        Environment.CurrentDirectory = carpeta
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = anterior
        Directory.Delete(carpeta, True)
    End Sub

    ''' <summary>Runs a program found on PATH and returns its output; fails when it fails.</summary>
    Private Shared Function Correr(programa As String, ParamArray argumentos As String()) As String
        Dim inicio As New ProcessStartInfo(programa, String.Join(" ", argumentos.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using proceso = Process.Start(inicio)
            Dim salida = proceso.StandardOutput.ReadToEnd()
            Dim errores = proceso.StandardError.ReadToEnd()
            proceso.WaitForExit()
            If proceso.ExitCode <> 0 Then Throw New InvalidOperationException(programa & ": " & errores)
            Return salida
        End Using
    End Function

    ''' <summary>Issues a key and PEM for "Juan Perez" under clase; returns their path without extension.</summary>
    Private Function Emitir(clase As String) As String
        Dim usuario = Path.Combine(carpeta, "usuario")
        Correr("ca", "emitir", carpeta, clase, "Juan Perez", usuario)
        Return usuario
    End Function

    ''' <summary>Fills the form as a user does, then clicks "Generar PFX"; returns the windows shown.</summary>
    Private Function Exportar(llave As String, pem As String, clave As String) As List(Of String)
        Return Programa.Ejecutar(
            Sub(f)
                ' Windows' file dialog leaves the current directory in the folder the user browsed to.
                ' C:\tmp is the same from every folder there; under Mono it is the relative C:/tmp, so
                ' that is made in the folder too.
                Environment.CurrentDirectory = destino
                Directory.CreateDirectory(Path.Combine("C:", "tmp"))
                Control(f, "txtRutaKey").Text = llave
                Control(f, "txtRutaPEM").Text = pem
                Control(f, "txtGuardarEn").Text = destino
                Control(f, "txtClavePEM").Text = clave
                ' Examinar... of "Archivo PEM": its dialog is closed, so pedirDN reads the path above.
                CType(Control(f, "btnAbrirPEM"), Button).PerformClick()
                CType(Control(f, "btnGeneraP12"), Button).PerformClick()
                f.Close()
            End Sub)
    End Function

    <Fact>
    Sub PedirDNLeeElCNDelSujetoYDelEmisor()
        Dim pem = Emitir("ClaseIIIFNAv3") & ".pem"
        Dim sujeto As String = Nothing, emisor As String = Nothing
        Programa.Ejecutar(
            Sub(f)
                Control(f, "txtRutaPEM").Text = pem
                sujeto = CType(f, Global.GenerarPFX.GenerarPFX).pedirDN("subject")
                emisor = CType(f, Global.GenerarPFX.GenerarPFX).pedirDN("issuer")
                f.Close()
            End Sub)
        Assert.Equal("Juan Perez", sujeto)
        Assert.Equal("CA RENLALOR SCD S.A. Clase III FNA v3", emisor)
    End Sub

    <Fact>
    Sub ObtenerCNTomaElUltimoCNSinEspaciosNiSaltoDeLinea()
        Using f As New Global.GenerarPFX.GenerarPFX()
            Assert.Equal("Juan Perez", f.obtenerCN("subject=CN = Otro, C = CR, O = Renlalor SCD S.A., CN = Juan Perez" & vbLf))
            Assert.Equal("", f.obtenerCN("subject=C = CR, O = Renlalor SCD S.A." & vbLf))
        End Using
    End Sub

    <Theory>
    <InlineData("ClaseIIv3", "", "CA RENLALOR SCD S.A. Clase II v3")>
    <InlineData("ClaseIIIFNAv3", "clave del PEM", "CA RENLALOR SCD S.A. Clase III FNA v3|CA RENLALOR SCD S.A. Clase III v2")>
    Sub GenerarPfxExportaLlaveCertificadoYCadena(clase As String, clave As String, intermedios As String)
        Dim usuario = Emitir(clase)
        Dim ventanas = Exportar(usuario & ".key", usuario & ".pem", clave)

        Assert.Contains(ventanas, Function(v) v.StartsWith("¡Certificado creado exitosamente!: "))
        Dim pfx = Assert.Single(Directory.GetFiles(destino))
        Assert.Matches("^Certificado\d{12}\.pfx$", Path.GetFileName(pfx))
        Dim contenido = Correr("openssl", "pkcs12", "-in", pfx, "-nodes", "-passin", "pass:" & clave)
        Assert.Contains("-----BEGIN PRIVATE KEY-----", contenido)
        Assert.Contains("friendlyName: Juan Perez" & vbLf, contenido)
        Dim esperados = ("Juan Perez|CA RENLALOR SCD S.A. Raiz|" & intermedios).Split("|"c).OrderBy(Function(c) c)
        Dim sujetos = Regex.Matches(contenido, "subject=.*CN = (.*)").Cast(Of Match).Select(Function(m) m.Groups(1).Value)
        Assert.Equal(esperados, sujetos.OrderBy(Function(c) c))
        Assert.ThrowsAny(Of InvalidOperationException)(Function() Correr("openssl", "pkcs12", "-in", pfx, "-nodes", "-passin", "pass:otra"))
    End Sub

    <Fact>
    Sub LlaveDeOtroCertificadoNoSeDaPorExportadaAunqueElPfxYaExista()
        Dim usuario = Emitir("ClaseIIv3")
        Dim otra = Path.Combine(carpeta, "otra")
        Correr("ca", "emitir", carpeta, "ClaseIIv3", "Ana Mora", otra)
        ' A PFX exported a moment ago, in this minute or the next, has the name this export gets.
        For Each minuto In {DateTime.Now, DateTime.Now.AddMinutes(1)}
            File.WriteAllText(Path.Combine(destino, "Certificado" & minuto.ToString("yyyyMMddHHmm") & ".pfx"), "")
        Next
        Dim ventanas = Exportar(otra & ".key", usuario & ".pem", "clave")
        Assert.Contains(ventanas, Function(v) v.StartsWith("Error al crear certificado: "))
        Assert.DoesNotContain(ventanas, Function(v) v.StartsWith("¡Certificado creado exitosamente!: "))
    End Sub

    <Fact>
    Sub CampoVacioNoExporta()
        Dim usuario = Emitir("ClaseIIv3")
        Dim ventanas = Exportar("", usuario & ".pem", "clave")
        Assert.Contains(ventanas, Function(v) v.StartsWith("Campos Vacios!: "))
        Assert.Empty(Directory.GetFiles(destino))
    End Sub

    <Fact>
    Sub EmisorDesconocidoNoExporta()
        Dim usuario = Emitir("Raiz")
        Dim ventanas = Exportar(usuario & ".key", usuario & ".pem", "clave")
        Assert.Contains(ventanas, Function(v) v.EndsWith(": No se encuentra la cadena de certificación especificada para ""CA RENLALOR SCD S.A. Raiz"""))
        Assert.Empty(Directory.GetFiles(destino))
    End Sub

    <Fact>
    Sub SinRaizNoExporta()
        Dim usuario = Emitir("ClaseIIv3")
        File.Delete(Path.Combine(carpeta, "Raiz.crt"))
        Dim ventanas = Exportar(usuario & ".key", usuario & ".pem", "clave")
        Assert.Contains(ventanas, Function(v) v.Contains(": Error al leer el certificado Clase Raiz: "))
        Assert.Empty(Directory.GetFiles(destino))
    End Sub
End Class
