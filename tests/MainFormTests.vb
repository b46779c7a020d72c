' Runs inside stubs/bench, with the device stand-in (stubs/device.py) playing the device on COM3.
Public Class MainFormTests
    Implements IDisposable
    ''' <summary>
    ''' Process started by StartDevice; Dispose kills it if it is still running after a test.
    ''' </summary>
    Private device As Process

    Public Sub New()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' Removing a leftover COM3 file makes StartDevice wait until the newly started device
        ' process creates it again.
        IO.File.Delete("COM3")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If device IsNot Nothing AndAlso Not device.HasExited Then device.Kill()
        ' Deletes the six /dev/ttyUSB10 to 15 files that the upload test creates, whether or not
        ' they exist.
        For n = 10 To 15
            IO.File.Delete("/dev/ttyUSB" & n)
        Next
    End Sub

    Private Sub StartDevice(name As String, Optional bootloader As String = "")
        ' Arguments are port, device name, version 1.00 and an optional bootloader spec, e.g.
        ' "COM3 TOMY-D2P43 1.00 /dev/ttyACM0 2".
        Dim info As New ProcessStartInfo("device.py", "COM3 " & name & " 1.00 " & bootloader)
        info.UseShellExecute = False
        ' Redirected so the upload test can read what the device printed after it exits.
        info.RedirectStandardOutput = True
        device = Process.Start(info)
        ' Polls every 50 ms with no timeout, so a device that never creates COM3 hangs the test.
        Do Until IO.File.Exists("COM3")
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    <Fact>
    Public Sub ScanFindsTheDeviceAndShowsItsFirmware()
        StartDevice("TOMY-D2P43")
        Using form As New MainForm()
            ' The checks run right after construction, so the port scan must complete inside
            ' MainForm's constructor.
            Assert.Equal("COM3", form.Controls("cmbsel").Text)
            Assert.Contains("TOMY-D2P43 coneccted to COM3" & vbCrLf & "Firmware version: 1.00", form.Controls("TextLog").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ScanReportsAnotherDeviceAndNoDeviceAsNotFound()
        StartDevice("OTHER-DEVICE")
        Using form As New MainForm()
            Assert.Contains("TOMY-D2P43 not found on COM3", form.Controls("TextLog").Text)
            ' EndsWith requires the not-found message to be the last log line.
            Assert.EndsWith("Device not found, select COM port manually." & vbCrLf, form.Controls("TextLog").Text)
            Assert.Equal("Device not found, select COM port manually.", form.Controls("TutoLabel").Text)
            Assert.Equal("", form.Controls("cmbsel").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheWindowReleasesThePort()
        StartDevice("TOMY-D2P43")
        Using port As New IO.Ports.SerialPort("COM3")
            Dim form As New MainForm()
            form.Show()
            ' Closing a shown form disposes it, and opening the port afterwards checks that the
            ' form released COM3.
            form.Close()
            Assert.True(form.IsDisposed)
            port.Open()
            Assert.True(port.IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub UploadWithNoPortOrAPortThatDoesNotOpenAsksForAnother()
        Using form As New MainForm()
            form.ButtonUploadClick(Nothing, EventArgs.Empty)
            Assert.Equal("Please select a COM port.", form.Controls("TutoLabel").Text)
            Assert.DoesNotContain("Port reset", form.Controls("TextLog").Text)
            form.Controls("cmbsel").Text = "COM3"
            form.ButtonUploadClick(Nothing, EventArgs.Empty)
            Assert.Equal("Port COM3 can not be opened, select another COM port.", form.Controls("TutoLabel").Text)
        End Using
    End Sub

    <Fact>
    Public Sub UploadFlashesTheFirmwareFileIntoTheDevice()
        ' Six other ports are listed, and the bootloader port appears two seconds after the reset.
        For n = 10 To 15
            IO.File.Create("/dev/ttyUSB" & n).Close()
        Next
        StartDevice("TOMY-D2P43", "/dev/ttyACM0 2")
        Using form As New MainForm()
            form.ButtonUploadClick(Nothing, EventArgs.Empty)
            ' Returns False if the device has not exited within 60 seconds, failing the test.
            Assert.True(device.WaitForExit(60000))
            Dim firmware As String = ""
            For Each record As String In IO.File.ReadAllLines(form.NombreFirmware)
                ' Intel HEX records keep only type 00 data; for a count of "10", 16 bytes give 32
                ' hex characters from index 9.
                If record.Substring(7, 2) = "00" Then firmware &= record.Substring(9, 2 * Convert.ToInt32(record.Substring(1, 2), 16))
            Next
            Assert.StartsWith("flash 0000: " & firmware, device.StandardOutput.ReadToEnd())
        End Using
    End Sub
End Class
