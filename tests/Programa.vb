<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs GenerarPFX as it starts (its entry point, My.MyApplication) on a thread of its own. A timer
''' on that thread closes every other form that opens (message boxes, file dialogs) and records it
''' as "Text: message", and calls the test's action once with the main form.
''' </summary>
Friend Module Programa

    Function Ejecutar(accion As Action(Of Form)) As List(Of String)
        Dim ventanas As New List(Of String)
        Dim iniciada As Boolean = False
        Dim hilo As New Threading.Thread(
            Sub()
                Dim reloj As New Timer() With {.Interval = 200}
                AddHandler reloj.Tick,
                    Sub()
                        Dim principal As Form = Nothing
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                            If TypeOf f Is Global.GenerarPFX.GenerarPFX Then
                                principal = f
                            Else
                                Dim texto = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                ventanas.Add(f.Text & ": " & If(texto Is Nothing, f.GetType().Name, texto.GetValue(f)))
                                f.Close()
                            End If
                        Next
                        If principal IsNot Nothing AndAlso Not iniciada Then
                            iniciada = True
                            principal.BeginInvoke(accion, principal)
                        End If
                    End Sub
                reloj.Start()
                GetType(Global.GenerarPFX.GenerarPFX).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
                reloj.Dispose()
            End Sub)
        hilo.SetApartmentState(Threading.ApartmentState.STA)
        hilo.Start()
        Assert.True(hilo.Join(60000), "El programa no terminó")
        Assert.True(iniciada, "La ventana principal no se mostró")
        Return ventanas
    End Function

    Function Control(formulario As Form, nombre As String) As Control
        Return formulario.Controls.Find(nombre, True).Single()
    End Function
End Module

Public Class ProgramaTests

    <Fact>
    Sub AlIniciarLlenaGuardarEnYCreaLaCarpetaYElPemTemporal()
        Dim escritorio = My.Computer.FileSystem.SpecialDirectories.Desktop
        Dim guardarEn As String = Nothing
        Programa.Ejecutar(Sub(f)
                              guardarEn = Control(f, "txtGuardarEn").Text
                              f.Close()
                          End Sub)
        Assert.Equal(escritorio & "\Solicitudes Certificados Renlalor\", guardarEn)
        Assert.True(Directory.Exists(guardarEn))
        Assert.Equal("", File.ReadAllText("C:\tmp\temporal.pem"))
    End Sub

    <Fact>
    Sub SalirCierraLaVentanaYTerminaElPrograma()
        Dim principal As Form = Nothing
        Programa.Ejecutar(Sub(f)
                              principal = f
                              CType(Control(f, "btnSalir"), Button).PerformClick()
                          End Sub)
        Assert.True(principal.IsDisposed)
    End Sub
End Class
