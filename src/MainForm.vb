' Finds a serial device by name and flashes new firmware onto it with avrdude. At startup the
' constructor probes COM1 to COM16 through the shared puerto port, sends iID, compares the reply
' with the expected device name, and preselects the matching port in cmbsel. The upload handler
' lists the ports, resets the chosen port through serialReset, waits for a new port to appear, and
' runs avrdude against it with the file in NombreFirmware. The six PuertoAbierto fields are
' scratch slots shared by both port listings and are cleared between them.
Imports System.Threading
Imports System.IO.Ports

Public Partial Class MainForm
    Public ComVolante As String
    Public PuertoAbierto1 As String
    Public PuertoAbierto2 As String
    Public PuertoAbierto3 As String
    Public PuertoAbierto4 As String
    Public PuertoAbierto5 As String
    Public PuertoAbierto6 As String
    Public PuertoArduino As String
    ''' <summary>
    ''' Holds indices 0 to 16; the probe loop only uses 1 to 16 and sets an entry to 1 when that COM
    ''' port opened.
    ''' </summary>
    Public ComActivos(16) As Integer
    Public NombreFirmware As String
    Public i, x As Integer

    Public Sub New()
        ' The Me.InitializeComponent call is required for Windows Forms designer support.
        Me.InitializeComponent()

        Dim respuesta As String
        Dim nombredispositivo As String = "TOMY-D2P43"
        NombreFirmware = "TOMY_D2_Pro_43_v2_F100.hex"
        Label1.Text = "Firmware 1.00 for TOMY D2 Pro 4.3 v2"
        ' A missing or busy COM number makes Open fail; execution goes on with IsOpen False, so
        ' that number is skipped.
        On Error Resume Next
        For i = 1 To 16
            puerto.PortName = "COM" & i
            puerto.Open()
            If puerto.IsOpen = True Then
                ComActivos(i) = 1
                puerto.DiscardOutBuffer()
                puerto.DiscardInBuffer()
                cmbsel.Items.Add("COM" & i)
                puerto.WriteLine("iID")
                ' ReadExisting returns only what has already arrived, so a reply slower than 200
                ' ms reads as empty or partial and does not match.
                System.Threading.Thread.Sleep(200)
                respuesta = puerto.ReadExisting()
                TextLog.AppendText("Searching on COM" & i & ": device " & respuesta & vbCrLf)
                ' The whole buffered reply must equal the name exactly.
                If respuesta = nombredispositivo Then
                    TextLog.Text = TextLog.Text & nombredispositivo & " coneccted to COM" & i & vbCrLf
                    TutoLabel.Text = "Device " & nombredispositivo & " found, push upload to upgrade firmware."
                    ' If several ports answer with the name, the last one probed wins.
                    ComVolante = "COM" & i
                    puerto.WriteLine("iFW")
                    System.Threading.Thread.Sleep(200)
                    respuesta = puerto.ReadExisting()
                    TextLog.Text = TextLog.Text & "Firmware version: " & respuesta & vbCrLf
                Else
                    TextLog.Text = TextLog.Text & nombredispositivo & " not found on COM" & i & vbCrLf
                End If
                puerto.DiscardOutBuffer()
                puerto.DiscardInBuffer()
                puerto.Close()


            End If

        Next
        ' ComVolante starts as Nothing, and Nothing <> "" is False in VB, so without a match the
        ' user must choose a port.
        If ComVolante <> "" Then
            cmbsel.Text = ComVolante
        Else
            TextLog.Text = TextLog.Text & "Device not found, select COM port manually." & vbCrLf
            TutoLabel.Text = "Device not found, select COM port manually."
        End If

    End Sub
    
    
    Sub ButtonUploadClick(sender As Object, e As EventArgs)
        If cmbsel.Text = "" Then
            TutoLabel.Text = "Please select a COM port."
            Exit Sub
        End If

        ' This listing is kept to tell apart, after the reset, the ports that are new.
        Dim puertosAntes = My.Computer.Ports.SerialPortNames
        For Each puerto As String In puertosAntes
            ' Each port fills the first empty slot (Nothing counts as ""); ports beyond the sixth
            ' are not stored.
            If PuertoAbierto1 = "" Then
                PuertoAbierto1 = puerto
            ElseIf PuertoAbierto2 = "" Then
                PuertoAbierto2 = puerto
            ElseIf PuertoAbierto3 = "" Then
                PuertoAbierto3 = puerto
            ElseIf PuertoAbierto4 = "" Then
                PuertoAbierto4 = puerto
            ElseIf PuertoAbierto5 = "" Then
                PuertoAbierto5 = puerto
            ElseIf PuertoAbierto6 = "" Then
                PuertoAbierto6 = puerto
            End If
        Next
        TextLog.Text = TextLog.Text & "Found ports " & PuertoAbierto1 & " " & PuertoAbierto2 & " " & PuertoAbierto3 & " " & PuertoAbierto4 & " " & PuertoAbierto5 & " " & PuertoAbierto6 & vbCrLf
        ' Clearing is required: a filled PuertoAbierto1 would end the wait loop below at once.
        PuertoAbierto1 = ""
        PuertoAbierto2 = ""
        PuertoAbierto3 = ""
        PuertoAbierto4 = ""
        PuertoAbierto5 = ""
        PuertoAbierto6 = ""
        ' Opening and closing at 1200 baud signals the board to reset into its bootloader. The
        ' second wait, repeated for up to ten seconds, gives the bootloader port time to appear.
        serialReset.PortName = cmbsel.Text
        TextLog.Text = TextLog.Text & "Port reset " & cmbsel.Text & vbCrLf
        Try
            serialReset.Open()
        Catch ex As Exception
            TextLog.Text = TextLog.Text & ex.Message & vbCrLf
            TutoLabel.Text = "Port " & cmbsel.Text & " can not be opened, select another COM port."
            Exit Sub
        End Try
        System.Threading.Thread.Sleep(1000)
        serialReset.Close()
        Dim espera As Integer = 0
        ' Only ports that were not listed before the reset are recorded.
        Do
            ' Example: ports before are COM3 and COM4; after the reset COM7 appears in the third
            ' pass, so PuertoAbierto1 becomes COM7 and the loop ends. With no new port it gives up
            ' after ten passes.
            System.Threading.Thread.Sleep(1000)
            espera += 1
            For Each puerto As String In My.Computer.Ports.SerialPortNames
                If puertosAntes.Contains(puerto) Then Continue For
                If PuertoAbierto1 = "" Then
                    PuertoAbierto1 = puerto
                ElseIf PuertoAbierto2 = "" Then
                    PuertoAbierto2 = puerto
                ElseIf PuertoAbierto3 = "" Then
                    PuertoAbierto3 = puerto
                ElseIf PuertoAbierto4 = "" Then
                    PuertoAbierto4 = puerto
                ElseIf PuertoAbierto5 = "" Then
                    PuertoAbierto5 = puerto
                ElseIf PuertoAbierto6 = "" Then
                    PuertoAbierto6 = puerto
                End If
            Next
        Loop While PuertoAbierto1 = "" AndAlso espera < 10
        TextLog.Text = TextLog.Text & "Found ports " & PuertoAbierto1 & " " & PuertoAbierto2 & " " & PuertoAbierto3 & " " & PuertoAbierto4 & " " & PuertoAbierto5 & " " & PuertoAbierto6 & vbCrLf
        If PuertoAbierto1 = "" Then
            TutoLabel.Text = "Bootloader port not found, push upload to try again."
            Exit Sub
        End If
        ' Takes the last filled slot, the last new port listed. Only the first six new ports are
        ' recorded.
        If (PuertoAbierto6 <> "") Then
            PuertoArduino = PuertoAbierto6
        ElseIf PuertoAbierto5 <> "" Then
            PuertoArduino = PuertoAbierto5
        ElseIf PuertoAbierto4 <> "" Then
            PuertoArduino = PuertoAbierto4
        ElseIf PuertoAbierto3 <> "" Then
            PuertoArduino = PuertoAbierto3
        ElseIf PuertoAbierto2 <> "" Then
            PuertoArduino = PuertoAbierto2
        ElseIf PuertoAbierto1 <> "" Then
            PuertoArduino = PuertoAbierto1
        End If


        ' The shell command runs in its own console, and the handler ends without waiting for
        ' avrdude. avrdude writes the Intel hex file to flash through the avr109 bootloader on the
        ' found port, and -D skips the chip erase. The config and hex names are relative, so they
        ' resolve against the working directory.
        Dim wShell
        wShell = CreateObject("wscript.shell")
        wShell.run("cmd /C avrdude -Cavrdude.conf -v -patmega32u4 -cavr109 -P" & PuertoArduino & " -b57600 -D -Uflash:w:" & NombreFirmware & ":i")
    End Sub

    Private Sub MainForm_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' On Error Resume Next lets the form close even if these buffer calls fail on a closed
        ' port.
        On Error Resume Next
        puerto.DiscardOutBuffer()
        puerto.DiscardInBuffer()
        puerto.Close()
    End Sub

End Class
