' A WinForms window that pairs each frame from a serial device with the latest GPS sentence read
' over TCP, and writes the pair to a geopackage project. The serial DataReceived handler buffers
' text up to a line ending. On the UI thread it then logs the frame and, once a GPS sentence is
' stored, passes the frame, that sentence and the selected pole height to the insert routine. A
' background thread reads the TCP stream, splits it into lines and stores the last line starting
' with the prefix in TB_Trame. A one-second timer turns the port state and the age of the last
' frame into the status label; settings are loaded on open and saved on closing.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class Vivaxer


    Public prj_gpkg_used As String

    ''' <summary>
    ''' Latest GPS line that matched the prefix; while it is empty, frames are only logged and
    ''' nothing is written to the geopackage.
    ''' </summary>
    Private lastGPGGA As String = ""
    ''' <summary>
    ''' Guards lastGPGGA, which the GPS thread writes and the serial receive thread reads.
    ''' </summary>
    Private gpsLock As New Object()
    Private gpsClient As TcpClient
    Private gpsStream As NetworkStream
    Private gpsThread As Thread
    Private gpsRunning As Boolean = False

    Private sp As SerialPort
    ''' <summary>
    ''' Text received after the last line ending, carried over between DataReceived events.
    ''' </summary>
    Private comBuffer As String = ""

    Private lastDataTime As DateTime = DateTime.MinValue ' Dernière trame reçue
    Private watchdog As New System.Windows.Forms.Timer() ' Timer de sécurité
    Private comConnected As Boolean = False
    ''' <summary>
    ''' Set on every frame by RX and recomputed from lastDataTime on each watchdog tick.
    ''' </summary>
    Private deviceAlive As Boolean = False


    Private Sub Vivaxer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadCOM()

        prj_gpkg_used = BaseDeRegistreCommun.LireOption("prj_surveyor_gpkg")

        LB_Connect.Text = "DISCONNECTED"
        LB_Connect.BackColor = Color.LightCoral

        TB_Log.Clear()
        TB_LOG_GPS.Clear()
        TB_Detec.Clear()


        ' If the saved project is missing, prj_new is called and its result ignored; RX rereads
        ' the setting on every frame anyway.
        If t_prj.prj_exists(prj_gpkg_used) Then
            Me.LB_BDD.Text = "Présence gpkg"
            TB_Log.Text = "Projet en cours : " & prj_gpkg_used & Environment.NewLine
        Else
            'création ou détection du projet si non présent par défaut 
            t_prj.prj_new()
        End If

        ' The timer ticks on the UI thread from load onward, so it shows "COM Disconnected" until
        ' a port is opened.
        watchdog.Interval = 1000 ' 1 seconde
        AddHandler watchdog.Tick, AddressOf WatchdogTick
        watchdog.Start()

        'chargement valeur 
        Dim Adresse_Courant As String = BaseDeRegistreCommun.LireOption("Adresse_IP")
        Dim Port_Courant As String = BaseDeRegistreCommun.LireOption("TCP_Port")
        Dim format_Courant As String = BaseDeRegistreCommun.LireOption("FormatTrame")
        Dim canne_Courant As String = BaseDeRegistreCommun.LireOption("HauteurCanne")

        'liste des cannes 
        Dim list_canne As List(Of String) = Liste_canne(canne_Courant)

        'affichage des valeurs 
        If Adresse_Courant <> "" Then
            TB_IP.Text = Adresse_Courant
        End If

        If Port_Courant <> "" Then
            TB_Port.Text = Port_Courant
        End If

        If format_Courant = "" Then
            TB_Trame.Text = "$GPGGA"
        Else
            TB_Trame.Text = format_Courant
        End If

        ' Liste_canne puts the saved value first, so index 0 restores it; a saved "180" yields
        ' "180","150",…,"250", with 180 listed twice.
        CB_Canne.DataSource = list_canne
        CB_Canne.SelectedIndex = 0
    End Sub

    Private Sub Vivaxer_Close(sender As Object, e As EventArgs) Handles MyBase.FormClosing
        BaseDeRegistreCommun.EcrireOption("Adresse_IP", TB_IP.Text)
        BaseDeRegistreCommun.EcrireOption("TCP_Port", TB_Port.Text)
        BaseDeRegistreCommun.EcrireOption("FormatTrame", TB_Trame.Text)
        BaseDeRegistreCommun.EcrireOption("HauteurCanne", CB_Canne.Text)
        watchdog.Stop()
        ' Closing the stream makes the blocked Read in GPSLoop fail, which ends the thread.
        StopGPS()
        ' The GPS thread writes its last message to the window before it ends.
        Do While gpsThread IsNot Nothing AndAlso gpsThread.IsAlive
            ' Messages must be pumped here: the GPS thread's Invoke calls need the UI thread, and
            ' without this it would block and the loop would never end.
            Application.DoEvents()
        Loop
        Disconnect()
    End Sub
    Private Sub LoadCOM()
        CB_COM.Items.Clear()
        For Each port In SerialPort.GetPortNames()
            CB_COM.Items.Add(port)
        Next
        If CB_COM.Items.Count > 0 Then CB_COM.SelectedIndex = 0
    End Sub

    Private Sub Connect()
        Try
            ' Baud rate is fixed at 9600; with no port selected SelectedItem is Nothing, the call
            ' throws, and comConnected stays False.
            sp = New SerialPort(CB_COM.SelectedItem.ToString(), 9600)
            AddHandler sp.DataReceived, AddressOf RX
            sp.Open()
            comConnected = True
        Catch ex As Exception
            comConnected = False
        End Try
    End Sub


    Private Sub Disconnect()
        Try
            If sp IsNot Nothing Then
                ' Detaching first stops further RX calls while the port is closing.
                RemoveHandler sp.DataReceived, AddressOf RX
                If sp.IsOpen Then sp.Close()
                sp = Nothing
            End If
            comConnected = False
            deviceAlive = False
            ' Dropping the partial frame stops it from being prepended to data from the next
            ' connection.
            comBuffer = ""
        Catch ex As Exception
        End Try
    End Sub

    '' Réception de la trame d'un callato
    Private Sub RX(sender As Object, e As SerialDataReceivedEventArgs)
        ' The project path is reread on every reception, so the current setting is used rather
        ' than the one read at load.
        prj_gpkg_used = BaseDeRegistreCommun.LireOption("prj_surveyor_gpkg")
        Try
            ' A frame ends with a line ending: what came up to the last one is handled as one
            ' detection, with line endings removed, and the rest waits for the next reception.
            comBuffer &= sp.ReadExisting()
            Dim fin As Integer = comBuffer.LastIndexOfAny({ControlChars.Cr, ControlChars.Lf})
            If fin < 0 Then Exit Sub
            Dim data As String = comBuffer.Substring(0, fin)
            ' Example: buffer "A1\r\nB2" gives fin 3, data "A1\r" (then "A1") and leaves "B2" for
            ' the next event.
            comBuffer = comBuffer.Substring(fin + 1)
            If String.IsNullOrWhiteSpace(data) Then Exit Sub

            data = data.Replace(vbCr, "").Replace(vbLf, "")
            Debug.Print(data)

            ' Prints each character code of the frame to the debug output.
            For Each c As Char In data
                Debug.Print(CStr(Asc(c)))

            Next




            lastDataTime = DateTime.Now
            deviceAlive = True
            Dim vivaxlastGPGGAtmp As String = ""
            ' Copied under the lock so the UI lambda uses a stable snapshot.
            SyncLock gpsLock
                vivaxlastGPGGAtmp = lastGPGGA
            End SyncLock

            ' Invoke is synchronous: this receive thread waits while the UI thread logs and
            ' inserts, and CB_Canne is read on the UI thread.
            Invoke(Sub()

                       TB_Log.AppendText("Reception Callato : " & data & Environment.NewLine)

                       If vivaxlastGPGGAtmp <> "" Then
                           Debug.Print(data)
                           Debug.Print(vivaxlastGPGGAtmp)
                           Debug.Print(CB_Canne.Text)

                           TB_Detec.AppendText(Now.ToString & " Trame envoyée au Geopackage : " & CB_Canne.Text & Environment.NewLine)

                           Try
                               t_gpkg_det_insert.gpkg_insert_row_gdal(prj_gpkg_used, data, vivaxlastGPGGAtmp, CB_Canne.Text)
                           Catch ex As Exception
                               Log("Erreur Geopackage : " & ex.Message)
                           End Try
                       End If

                   End Sub)

        Catch
            ' Ignore
        End Try
    End Sub

    '' GPS DATA

    Private Sub BT_Listen_Click(sender As Object, e As EventArgs) Handles BT_Listen.Click
        ' gpsRunning becomes True only after a successful connection, so a failed start leaves the
        ' button ready to start again.
        If gpsRunning Then
            StopGPS()
        Else
            StartGPS()
        End If
    End Sub

    Private Sub StartGPS()
        Try
            Dim ip As String = TB_IP.Text.Trim()
            ' A non-numeric port or a refused connection throws and is swallowed, with no message
            ' shown.
            Dim port As Integer = Integer.Parse(TB_Port.Text)

            gpsClient = New TcpClient()

            ' Connect blocks the UI thread until it succeeds or fails.
            gpsClient.Connect(ip, port)

            gpsStream = gpsClient.GetStream()
            gpsRunning = True

            gpsThread = New Thread(AddressOf GPSLoop)
            ' As a background thread it does not keep the process alive after the window is gone.
            gpsThread.IsBackground = True
            gpsThread.Start()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub StopGPS()
        Try
            ' The flag is cleared before closing so the loop does not start another read.
            gpsRunning = False
            If gpsStream IsNot Nothing Then gpsStream.Close()
            If gpsClient IsNot Nothing Then gpsClient.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GPSLoop()
        ' A VB array bound of 1024 gives 1025 bytes per read.
        Dim buffer(1024) As Byte
        Dim gpsBuffer As String = ""

        Try
            While gpsRunning AndAlso gpsClient IsNot Nothing AndAlso gpsClient.Connected

                Dim bytesRead As Integer = gpsStream.Read(buffer, 0, buffer.Length)
                ' Zero bytes means the GPS server closed the connection.
                If bytesRead <= 0 Then Exit While


                Dim data As String = Encoding.ASCII.GetString(buffer, 0, bytesRead)

                Invoke(Sub()
                           TB_LOG_GPS.AppendText(data)
                       End Sub)

                gpsBuffer &= data
                ' Only CRLF and LF split lines; the last piece may be incomplete and is kept.
                ' Example: "$GPGGA,1\r\n$GP" stores "$GP" and handles "$GPGGA,1".
                Dim lines() As String = gpsBuffer.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
                gpsBuffer = lines(lines.Length - 1)
                For i = 0 To lines.Length - 2
                    Dim line As String = lines(i).Trim()

                    ' Among several matching lines in one read, the last one wins.
                    If line.StartsWith(TB_Trame.Text) Then
                        SyncLock gpsLock
                            lastGPGGA = line
                            Invoke(Sub()
                                       LB_GPS.Text = "Réception " & TB_Trame.Text
                                   End Sub)
                        End SyncLock
                    End If
                Next
            End While

        Catch ex As Exception
            ' This also reports the read failure caused by StopGPS when listening is stopped.
            Invoke(Sub()
                       TB_LOG_GPS.AppendText("GPS ERROR: " & ex.Message & Environment.NewLine)
                   End Sub)
        End Try
    End Sub

    '' Watchdog central

    Private Sub WatchdogTick(sender As Object, e As EventArgs)
        ' With no port, or a port that failed to open, the status is always "COM Disconnected".
        If sp Is Nothing OrElse Not sp.IsOpen Then
            UpdateStatus(False, False)
            Exit Sub
        End If
        ' --- Aucune trame jamais reçue ---
        If lastDataTime = DateTime.MinValue Then
            UpdateStatus(True, False)
            Exit Sub
        End If

        ' --- Trames reçues ---
        deviceAlive = (DateTime.Now - lastDataTime).TotalSeconds <= 3
        UpdateStatus(comConnected, deviceAlive)

    End Sub

    '' Gestion d'Affichage
    Private Sub UpdateStatus(com As Boolean, alive As Boolean)

        ' The port state is checked before liveness, so a closed port hides any recent data.
        If Not com Then

            LB_Connect.Text = "COM Disconnected"
            LB_Connect.BackColor = Color.LightCoral

        ElseIf Not alive Then

            LB_Connect.Text = "Connected (No Data)"
            LB_Connect.BackColor = Color.LightGreen

        Else

            LB_Connect.Text = "Recepted"
            LB_Connect.BackColor = Color.LightGreen
        End If

    End Sub


    Private Sub Log(msg As String)
        ' It writes to the TextBox directly, so it must run on the UI thread, as it does inside
        ' RX's Invoke.
        TB_Log.AppendText(DateTime.Now.ToString("HH:mm:ss.fff") & " | " & msg & Environment.NewLine)
    End Sub


    Private Sub BT_Connect_Click(sender As Object, e As EventArgs) Handles BT_Connect.Click
        If sp IsNot Nothing AndAlso sp.IsOpen Then
            Disconnect()
        Else
            Connect()
        End If
    End Sub

    Private Sub BT_New_Click(sender As Object, e As EventArgs) Handles BT_new.Click

        Dim status As String
        status = t_prj.prj_new()
        TB_Log.AppendText(status & Environment.NewLine)

    End Sub

    Private Sub BT_open_Click(sender As Object, e As EventArgs) Handles BT_open.Click

        Dim stop_prj As Boolean
        ' prj_select is called again until it returns True.
        Do Until stop_prj = True
            stop_prj = t_prj.prj_select()
        Loop

    End Sub
    Public Function Liste_canne(ByVal Tmp As String) As List(Of String)
        Dim List_Canne As New List(Of String)()

        ' The given value comes first, followed by 150 to 250 in steps of 10, for 12 entries.
        List_Canne.Add(Tmp)

        For i As Integer = 150 To 250 Step 10
            List_Canne.Add(i.ToString())
        Next
        Return List_Canne
    End Function
End Class
