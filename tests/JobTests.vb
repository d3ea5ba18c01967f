' Runs the built program under Mono with the stubs (stubs/: kernel32, advapi32 and cmd) and reads
' what the cmd stand-in printed. The uninstall window needs a display (DISPLAY) and xdotool.
' Mono splits the arguments like a shell: a Windows path goes in single quotes.
Public Class JobTests
    ''' <summary>
    ''' Goes four levels up from the test output folder to reach the stubs folder, so it depends on
    ''' how deep the build puts the test output.
    ''' </summary>
    Private Shared ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))

    ''' <summary>
    ''' Puts the stubs folder first on PATH so a bare cmd resolves there, and points LD_LIBRARY_PATH
    ''' at it so the native libraries load from it. REGISTRY_ROOT names the folder built by
    ''' Registry; an empty string sets the variable empty.
    ''' </summary>
    Private Shared Function Start(ByVal registry As String, ByVal arguments As String) As Process
        Dim info As New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InstallAllDrivers.exe") & " " & arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("PATH") = Stubs & ":" & Environment.GetEnvironmentVariable("PATH")
        info.EnvironmentVariables("LD_LIBRARY_PATH") = Stubs
        info.EnvironmentVariables("REGISTRY_ROOT") = registry
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Output is read asynchronously before waiting, so a full pipe cannot block the child; after
    ''' 30 seconds the assert fails instead of hanging.
    ''' </summary>
    Private Shared Function Finish(ByVal program As Process) As String
        Dim output = program.StandardOutput.ReadToEndAsync()
        Assert.True(program.WaitForExit(30000), "the program did not end")
        Return output.Result
    End Function

    ''' <summary>
    ''' Returns the output trimmed of its newline so it can be spliced straight into the next
    ''' xdotool command.
    ''' </summary>
    Private Shared Function Xdotool(ByVal arguments As String) As String
        Dim info As New ProcessStartInfo("xdotool", arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.StandardOutputEncoding = Text.Encoding.UTF8
        Return Finish(Process.Start(info)).Trim()
    End Function

    ' A registry folder with the given uninstall strings, by driver key (Nothing: no key at all)
    Private Shared Function Registry(ByVal usb As String, ByVal modbus As String, ByVal unitelway As String) As String
        ' A random folder name keeps each test's registry apart; nothing here deletes it
        ' afterwards.
        Dim root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim names() = {"DUSB", "DMODBUS", "DUNTLW"}
        Dim values() = {usb, modbus, unitelway}
        ' A Nothing value creates no key at all, while an empty string creates the key with an
        ' empty UninstallString, which the Oui test uses for Unitelway.
        For i = 0 To 2
            If values(i) IsNot Nothing Then
                Dim key = Path.Combine(root, "HKEY_LOCAL_MACHINE", "SOFTWARE", "Zallanex Electric", names(i), "CurrentVersion", "COMObject")
                Directory.CreateDirectory(key)
                File.WriteAllText(Path.Combine(key, "UninstallString"), values(i))
            End If
        Next
        Return root
    End Function

    ' Returns the uninstall window's message once the window shows, then clicks the button
    Private Shared Function Answer(ByVal button As String) As String
        ' The --sync search blocks until a visible window named exactly after the button appears,
        ' which also waits for the dialog. The click then lets the program go on.
        Dim target = Xdotool("search --sync --onlyvisible --name ^" & button & "$")
        Dim message = Xdotool("getwindowname " & Xdotool("search --name suivants"))
        Xdotool("mousemove --window " & target & " 20 20 click 1")
        Return message
    End Function

    <Fact>
    Public Sub NoArguments_StartsTheSixInstallersByBareNameInOrder()
        ' Only the first bare name lacks a leading space inside the quotes, and the expected text
        ' pins this, with LF endings.
        Assert.Equal("/c ""ZallanexUnitelwayDriverSuite.exe""" & vbLf &
                     "/c "" ZallanexModbusDriverSuite.exe""" & vbLf &
                     "/c "" ZallanexPLCUSBDriverSuite.exe""" & vbLf &
                     "/c "" ZallanexTPCI57DriverSuite.exe""" & vbLf &
                     "/c "" ZallanexUsbFipDriverSuite.exe""" & vbLf &
                     "/c "" ZallanexXipDriverSuite.exe""" & vbLf, Finish(Start("", "")))
    End Sub

    <Fact>
    Public Sub DefaultSetup_StartsTheThreeStandardInstallersAndOutweighsOtherOptions()
        ' The USB option is also given, yet only the three standard installers run, in this order.
        Assert.Equal("/c ""C:\Setup\Drivers\ZallanexPLCUSBDriverSuite.exe""" & vbLf &
                     "/c ""C:\Setup\Drivers\ZallanexUnitelwayDriverSuite.exe""" & vbLf &
                     "/c ""C:\Setup\Drivers\ZallanexModbusDriverSuite.exe""" & vbLf,
                     Finish(Start("", "'C:\Setup\Drivers' Default USB")))
    End Sub

    <Fact>
    Public Sub WiseSetup_StartsOnlyTheChosenInstallersWithoutUProData()
        ' The UPro_data segment is dropped from the folder, and USB runs before MODBUS even though
        ' the arguments name MODBUS first.
        Assert.Equal("/c ""C:\Setup\Drivers\ZallanexPLCUSBDriverSuite.exe""" & vbLf &
                     "/c ""C:\Setup\Drivers\ZallanexModbusDriverSuite.exe""" & vbLf,
                     Finish(Start("", "'C:\Setup\UPro_data\Drivers' WISE MODBUS USB")))
    End Sub

    <Fact>
    Public Sub Uninstall_Oui_RemovesOnlyTheDriversThatHaveAnUninstallString()
        Dim program = Start(Registry("{USB-1}", "{MODBUS-2}", ""), "uninstall")
        Dim message = Answer("Oui")
        Assert.Contains("Driver PLCUSB", message)
        Assert.Contains("Driver Modbus", message)
        Assert.DoesNotContain("Unitelway", message)
        Assert.Equal("/c msiexec /x ""{USB-1}"" /q" & vbLf &
                     "/c msiexec /x ""{MODBUS-2}"" /q" & vbLf, Finish(program))
    End Sub

    <Fact>
    Public Sub Uninstall_Non_RemovesNothingAndMissingKeysAreNotListed()
        ' Answering Non runs no command, so the captured output is empty.
        Dim program = Start(Registry(Nothing, Nothing, "{UNTLW-3}"), "uninstall")
        Dim message = Answer("Non")
        Assert.Contains("Driver Unitelway", message)
        Assert.DoesNotContain("PLCUSB", message)
        Assert.DoesNotContain("Modbus", message)
        Assert.Equal("", Finish(program))
    End Sub
End Class
