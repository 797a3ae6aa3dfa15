Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Public Class VivaxerTests

    <Fact>
    Sub LeGpsAfficheCeQuiArriveEtNeGardeQueLesTramesGgaEntieres()
        ' Options live in the registry and outlive each test, so a project is stored first so that
        ' the start opens no dialog.
        BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", CopieModele())
        BaseDeRegistreCommun.EcrireOption("FormatTrame", "")
        ' Port 0 lets the system choose a free port, which EcouterLeGps reads back from
        ' LocalEndpoint.
        Dim ecoute As New TcpListener(IPAddress.Loopback, 0)
        ecoute.Start()
        Using fenetre As New Vivaxer
            fenetre.Show()
            EcouterLeGps(fenetre, ecoute)
            Using client = ecoute.AcceptTcpClient(), flux = client.GetStream()
                ' The first chunk stops in the middle of a GGA sentence: the log shows the raw
                ' text at once, but the status keeps "Statut Gps" until a whole GGA line has
                ' arrived.
                Dim debut = "$GPGSV,3,1,11,03,03,111,00*74" & vbCrLf & "$GPGGA,165749,4808.2"
                Envoyer(flux, debut)
                Attendre(Function() fenetre.TB_LOG_GPS.Text = debut)
                Assert.Equal("Statut Gps", fenetre.LB_GPS.Text)

                ' This chunk completes the sentence up to CRLF, and only then does the status
                ' report the GGA.
                Envoyer(flux, "50,N,00156.316,W,1,04,1.0,91.1,M,,*32" & vbCrLf)
                Attendre(Function() fenetre.LB_GPS.Text = "Réception $GPGGA")
                Assert.EndsWith("*32" & vbCrLf, fenetre.TB_LOG_GPS.Text)

                ' A second click on Listen stops the reading, the log shows GPS ERROR and the form
                ' closes its socket, so the server's Read returns 0 (end of stream) instead of
                ' throwing after the 5 s timeout.
                fenetre.BT_Listen.PerformClick()
                Attendre(Function() fenetre.TB_LOG_GPS.Text.Contains("GPS ERROR"))
                client.ReceiveTimeout = 5000
                Assert.Equal(0, flux.Read(New Byte(9) {}, 0, 10))
            End Using

            ' The GPS server closes the connection: the reading ends.
            fenetre.BT_Listen.PerformClick()
            ecoute.AcceptTcpClient().Close()
            Dim lecture = CType(GetType(Vivaxer).GetField("gpsThread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(fenetre), Thread)
            Attendre(Function() Not lecture.IsAlive)
        End Using
        ecoute.Stop()
    End Sub

    <Fact>
    Sub FermerLaFenetreArreteLeGps()
        BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", CopieModele())
        Dim ecoute As New TcpListener(IPAddress.Loopback, 0)
        ecoute.Start()
        Using fenetre As New Vivaxer
            fenetre.Show()
            EcouterLeGps(fenetre, ecoute)
            Using client = ecoute.AcceptTcpClient(), flux = client.GetStream()
                ' Closing the window must close the GPS socket, which the server sees as end of
                ' stream.
                fenetre.Close()
                client.ReceiveTimeout = 5000
                Assert.Equal(0, flux.Read(New Byte(9) {}, 0, 10))
            End Using
        End Using
        ecoute.Stop()
    End Sub

    <Fact>
    Sub LesOptionsSontGardeesALaFermetureEtRendues()
        BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", CopieModele())
        Using fenetre As New Vivaxer
            fenetre.Show()
            fenetre.TB_IP.Text = "127.0.0.1"
            fenetre.TB_Port.Text = "10110"
            fenetre.TB_Trame.Text = "$GNGGA"
            fenetre.CB_Canne.SelectedIndex = 3
            ' Close saves the fields, and the next form reads them back at start.
            fenetre.Close()
        End Using
        Using fenetre As New Vivaxer
            fenetre.Show()
            Assert.Equal({"127.0.0.1", "10110", "$GNGGA"}, {fenetre.TB_IP.Text, fenetre.TB_Port.Text, fenetre.TB_Trame.Text})
            ' The list holds 170 first, then 150 to 250 in steps of 10, so index 3 is the second
            ' 170 and the saved text gives back 170.
            Assert.Equal({"170", "150", "160", "170", "180", "190", "200", "210", "220", "230", "240", "250"}, fenetre.CB_Canne.Items.Cast(Of String))
            Assert.Equal("170", fenetre.CB_Canne.Text)
        End Using
    End Sub

    <Fact>
    Sub LeBoutonCallatoOuvrePuisFermeLePortSerie()
        BaseDeRegistreCommun.EcrireOption("prj_surveyor_gpkg", CopieModele())
        Using fenetre As New Vivaxer
            fenetre.Show()
            ' The first click opens the serial port, which shows as a link with no data yet, and
            ' the second click closes it.
            fenetre.BT_Connect.PerformClick()
            Attendre(Function() fenetre.LB_Connect.Text = "Connected (No Data)")
            fenetre.BT_Connect.PerformClick()
            Attendre(Function() fenetre.LB_Connect.Text = "COM Disconnected")

            ' With no port selected, the link stays down; the blank text waits for the next watchdog tick.
            fenetre.CB_COM.SelectedIndex = -1
            fenetre.LB_Connect.Text = ""
            fenetre.BT_Connect.PerformClick()
            Attendre(Function() fenetre.LB_Connect.Text = "COM Disconnected")
        End Using
    End Sub

    ''' <summary>
    ''' Points the form at the test listener and starts listening; the caller must then accept the
    ''' connection.
    ''' </summary>
    Private Sub EcouterLeGps(fenetre As Vivaxer, ecoute As TcpListener)
        fenetre.TB_IP.Text = "127.0.0.1"
        fenetre.TB_Port.Text = CType(ecoute.LocalEndpoint, IPEndPoint).Port.ToString
        fenetre.BT_Listen.PerformClick()
    End Sub

    Private Sub Envoyer(flux As NetworkStream, texte As String)
        Dim octets = Encoding.ASCII.GetBytes(texte)
        flux.Write(octets, 0, octets.Length)
    End Sub

    ''' <summary>
    ''' Lets the window handle its messages, the GPS thread's among them, until the condition holds.
    ''' </summary>
    Private Sub Attendre(condition As Func(Of Boolean))
        ' Gives up after 5 s, and the last check then fails the test if the condition is still
        ' false.
        Dim limite = Now.AddSeconds(5)
        While Not condition() AndAlso Now < limite
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub
End Class
