Option Strict Off
Option Explicit On
Module Module1
	
	
	'> Imports ncessaires pour l'excution d'un fichier EXE (modifi pour l'V.B.)
	
	
    Private Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessID As Integer
        Dim dwThreadID As Integer
    End Structure
	
    Private Structure STARTUPINFO
		Dim cb As Integer
		Dim lpReserved As String
		Dim lpDesktop As String
		Dim lpTitle As String
		Dim dwX As Integer
		Dim dwY As Integer
		Dim dwXSize As Integer
		Dim dwYSize As Integer
		Dim dwXCountChars As Integer
		Dim dwYCountChars As Integer
		Dim dwFillAttribute As Integer
		Dim dwFlags As Integer
		Dim wShowWindow As Short
		Dim cbReserved2 As Short
		Dim lpReserved2 As Integer
		Dim hStdInput As Integer
		Dim hStdOutput As Integer
		Dim hStdError As Integer
	End Structure
	
	Private Const NORMAL_PRIORITY_CLASS As Integer = &H20
	Private Const INFINITE As Short = -1
	Public Const SW_HIDE As Short = 0
	Public Const STARTF_USESHOWWINDOW As Integer = &H1
	
	'
	' * > DEBUT <
	' * > Imports pour le WINDOWS REGISTRY <
	' *
	' * Available in the Knowledge Base:
	' * Q136017 How To Add or Modify a Value in the Registry with Visual Basic
	' * Q158477 How To Read Values From the Registry with Visual Basic
	' * Q179206 How To Enumerate Subkeys in the Registry with Visual Basic
	' *
	
	'--------------------------------------------
	'--- CONSTANTES et FONCTIONS UTILISEES ------
	'----- POUR LES REGISTRY WINDOWS -----------
	'--------------------------------------------
	Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
	Private Const ERROR_SUCCESS As Short = 0
	Private Const SYNCHRONIZE As Integer = &H100000
	Private Const STANDARD_RIGHTS_READ As Integer = &H20000
	Private Const STANDARD_RIGHTS_WRITE As Integer = &H20000
	Private Const STANDARD_RIGHTS_EXECUTE As Integer = &H20000
	Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
	Private Const STANDARD_RIGHTS_ALL As Integer = &H1F0000
	' QueryValue  Registry  Const
	Private Const KEY_QUERY_VALUE As Integer = &H1
	Private Const KEY_SET_VALUE As Integer = &H2
	Private Const KEY_CREATE_SUB_KEY As Integer = &H4
	Private Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
	Private Const KEY_NOTIFY As Integer = &H10
	Private Const KEY_CREATE_LINK As Integer = &H20
	Private Const KEY_READ As Integer = ((STANDARD_RIGHTS_READ Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY) And Not SYNCHRONIZE)
	Public Const REG_SZ As Integer = 1 ' Pour les chaines se terminant par un caractre NULL
	Public Const REG_DWORD As Integer = 4 ' Mmoire sur 32 bits
	'VARAIBLES CONTENANT LES VALEURS DES 3 DRIVERS AU CAS OU ILS SOIENT DEJA INSTALLES
    Public usb_key, unitelway_key, modbus_key, drvmanager_key As String
    Public uninstall_driver_question As Boolean
	Private Declare Function CreateFile Lib "kernel32"  Alias "CreateFileA"(ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwSharedMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
	Private Declare Function CloseHandle Lib "kernel32"  (ByVal hObject As Integer) As Integer
	Private Declare Function GetFileTime Lib "kernel32"  (ByVal hFile As Integer, ByRef lpCreationTime As Decimal, ByRef lpLastAccessTime As Decimal, ByRef lpLastWriteTime As Decimal) As Integer
	Private Declare Function WaitForSingleObject Lib "kernel32"  (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
	Private Declare Function CreateProcessA Lib "kernel32"  (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, ByVal lpCommandLine As String, ByVal lpProcessAttributes As Integer, ByVal lpThreadAttributes As Integer, ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnvironment As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpCurrentDirectory As String, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Integer
	Private Declare Function GetExitCodeProcess Lib "kernel32"  (ByVal hProcess As Integer, ByRef lpExitCode As Integer) As Integer
	Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
	Public Declare Function RegOpenKeyEx Lib "advapi32.dll"  Alias "RegOpenKeyExA"(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Public Declare Function RegQueryValueExString Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegQueryValueExLong Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer
    Public Declare Function RegQueryValueExNULL Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
    Public Function QueryValueEx(ByVal lhKey As Integer, ByVal szValueName As String, ByRef vValue As Object) As Integer
        On Error GoTo QueryValueExError

        Dim cch, lrc, lType As Integer

        'determine the size and type of data to be read
        lrc = RegQueryValueExNULL(lhKey, szValueName, 0, lType, 0, cch)
        ' Any status other than ERROR_SUCCESS from the size query raises; the
        ' handler resumes at the exit label and returns that status with vValue left unchanged.
        If lrc <> ERROR_SUCCESS Then Err.Raise(5)


        Select Case lType
            Case REG_SZ
                Dim sValue As String
                ' The size query counts the terminating null in cch, so the buffer is sized to
                ' hold it and Left drops it; for "abc" cch is 4 and vValue becomes "abc".
                sValue = New String(vbNullChar, cch)
                lrc = RegQueryValueExString(lhKey, szValueName, 0, lType, sValue, cch)
                If lrc = ERROR_SUCCESS Then
                    vValue = Left(sValue, cch - 1)
                Else
                    vValue = Nothing
                End If
            Case REG_DWORD
                Dim lValue As Integer
                ' The size query has already set cch to the DWORD size, which this call needs to
                ' fill lValue.
                lrc = RegQueryValueExLong(lhKey, szValueName, 0, lType, lValue, cch)
                If lrc = ERROR_SUCCESS Then vValue = lValue
            ' Unsupported value types return -1 and leave vValue unchanged, so callers see them as
            ' failures.
            Case Else
                'all other data types not supported
                lrc = -1
        End Select

QueryValueExExit:
        QueryValueEx = lrc
        Exit Function

QueryValueExError:
        Resume QueryValueExExit
    End Function
	'fonction executant un fichier avec arguments ou non, cache la DOS BOX et envoie le return code
	Public Function ExecCmd(ByRef cmdline As String)
        Dim proc As PROCESS_INFORMATION
        Dim start As STARTUPINFO
        Dim ret As Integer
        ' Initialize the STARTUPINFO structure:
        start.cb = Len(start)
        ' wShowWindow is only honoured when this flag is set; together they start the console
        ' hidden.
        start.dwFlags = STARTF_USESHOWWINDOW
        start.wShowWindow = SW_HIDE
        ' Start the shelled application:
        ret = CreateProcessA(vbNullString, cmdline, 0, 0, 1, NORMAL_PRIORITY_CLASS, 0, vbNullString, start, proc)
        ' Wait for the shelled application to finish:
        ret = WaitForSingleObject(proc.hProcess, INFINITE)
        ' The function returns the child's exit code, which overwrites the wait result held in
        ' ret.
        GetExitCodeProcess(proc.hProcess, ret)
        ' Both handles come from CreateProcess and are closed here once the exit code has been
        ' read.
        CloseHandle(proc.hThread)
        CloseHandle(proc.hProcess)
        ExecCmd = ret
    End Function


    Public Function trace(ByRef comment As String)
        ''DEBUGGING ROUTINE PERMETTANT DE CREER UN FICHIER TRACES DANS C:\Temp
        Dim FSO As Object
        Dim log_file As Object
        FSO = CreateObject("Scripting.FileSystemObject")
        If Not FSO.FileExists("c:\Temp\driver.log") Then
            ' Mode 1 here overwrites, while 8 below appends, so one file collects every traced
            ' line.
            log_file = FSO.CreateTextFile("c:\Temp\driver.log", 1)
        Else
            log_file = FSO.OpenTextFile("c:\Temp\driver.log", 8) 'appending mode
        End If
        log_file.WriteLine(comment)
        log_file.Close()
    End Function
   
    Public Sub Main()
        ' Any runtime error skips only the failing line, so a failed installer launch does not
        ' stop the ones after it.
        On Error Resume Next
        Dim cmdline, path As String
        Dim start_pos As Short
        Dim wise_path, is_path, setup_type As String

        wise_path = ""
        is_path = ""
        If InStr(Command(), "WISE") Then
            setup_type = "WISE"
        Else
            setup_type = "IS"
        End If
        'j'appelle tous les fichiers les uns a la suite des autres afin de lancer l'installation simultane
        Select Case setup_type
            Case "WISE"
                start_pos = InStr(Command(), "Drivers")
                ' "Drivers" is 7 characters, so start_pos + 6 keeps everything up to and including
                ' it; for "C:\Setup\Drivers Default" start_pos is 10 and the result is
                ' "C:\Setup\Drivers".
                wise_path = Left(Command(), start_pos + 6)
                wise_path = Replace(wise_path, "UPro_data\", "")
            Case "IS"
                start_pos = InStr(Command(), "Drivers")
                is_path = Left(Command(), start_pos + 6)
        End Select
        ' Only one of the two parts is set for a given setup type, so path is that folder with a
        ' trailing backslash.
        path = is_path & wise_path & "\"
        Select Case Command()
            ' With no arguments the six installers are started by bare name, so cmd resolves them
            ' from the current directory or the search path.
            Case "" 'tous les drivers
                cmdline = "cmd /c """ & "ZallanexUnitelwayDriverSuite.exe" & """"
                ExecCmd(cmdline)
                cmdline = "cmd /c "" " & "ZallanexModbusDriverSuite.exe" & """"
                ExecCmd(cmdline)
                cmdline = "cmd /c "" " & "ZallanexPLCUSBDriverSuite.exe" & """"
                ExecCmd(cmdline)
                cmdline = "cmd /c "" " & "ZallanexTPCI57DriverSuite.exe" & """"
                ExecCmd(cmdline)
                cmdline = "cmd /c "" " & "ZallanexUsbFipDriverSuite.exe" & """"
                ExecCmd(cmdline)
                cmdline = "cmd /c "" " & "ZallanexXipDriverSuite.exe" & """"
                ExecCmd(cmdline)
            ' Only an exact, case-sensitive "uninstall" reaches this branch; any other text falls
            ' to Case Else.
            Case "uninstall"
                ' ShowDialog blocks until a button closes the form and sets
                ' uninstall_driver_question.
                Form1.ShowDialog()
                If uninstall_driver_question = True Then
                    ' The three keys must be filled here before they are tested below; each holds
                    ' "false" when that driver has no uninstall entry.
                    Call uninstall_drivers("default")
                    If usb_key <> "false" Then
                        ' The uninstall string is quoted as one argument; /x removes the product
                        ' and /q runs without any interface.
                        cmdline = "cmd /c msiexec /x """ & usb_key & """ /q"
                        ExecCmd(cmdline)
                    End If
                    If modbus_key <> "false" Then
                        cmdline = "cmd /c msiexec /x """ & modbus_key & """ /q"
                        ExecCmd(cmdline)
                    End If
                    If unitelway_key <> "false" Then
                        cmdline = "cmd /c msiexec /x """ & unitelway_key & """ /q"
                        ExecCmd(cmdline)
                    End If
                End If
            Case Else
                ' "Default" installs the three standard drivers and takes precedence, so any other
                ' options on the same line are ignored.
                If InStr(Command(), "Default") Then
                    cmdline = "cmd /c """ & path & "ZallanexPLCUSBDriverSuite.exe" & """"
                    ExecCmd(cmdline)
                    cmdline = "cmd /c """ & path & "ZallanexUnitelwayDriverSuite.exe" & """"
                    ExecCmd(cmdline)
                    cmdline = "cmd /c """ & path & "ZallanexModbusDriverSuite.exe" & """"
                    ExecCmd(cmdline)
                Else
                    ' Each option is tested on its own, so several can be combined and they always
                    ' run in the order USB, UNTLW, MODBUS.
                    If InStr(Command(), "USB") Then
                        cmdline = "cmd /c """ & path & "ZallanexPLCUSBDriverSuite.exe" & """"
                        ExecCmd(cmdline)
                    End If
                    If InStr(Command(), "UNTLW") Then
                        cmdline = "cmd /c """ & path & "ZallanexUnitelwayDriverSuite.exe" & """"
                        ExecCmd(cmdline)
                    End If
                    If InStr(Command(), "MODBUS") Then
                        cmdline = "cmd /c """ & path & "ZallanexModbusDriverSuite.exe" & """"
                        ExecCmd(cmdline)
                    End If
                End If
        End Select
    End Sub
	
	'FUNCTION RETOURNANT LES CLS DU REGISTRY DES PROGRAMMES DRIVERS
	'ON PEUT AINSI DETERMINER SI ELLES DOIVENT ETRE UNINSTALLEES
	'OU NON
    Public Sub uninstall_drivers(ByRef uninstall_type As String)
        ' Each key is read from the registry subkey named after its driver.
        Dim driver_to_uninstall As String
        driver_to_uninstall = "DUSB"
        usb_key = get_uninstall_drivers_string(driver_to_uninstall)
        driver_to_uninstall = "DUNTLW"
        unitelway_key = get_uninstall_drivers_string(driver_to_uninstall)
        driver_to_uninstall = "DMODBUS"
        modbus_key = get_uninstall_drivers_string(driver_to_uninstall)
    End Sub
    ' Insert """ at the beginning of the string and after setup.exe
    Function add_quote(ByRef string_to_modify As String)
        Dim first_part As String
        Dim pos_in_string As Short
        pos_in_string = 0
        ' The parameter is ByRef, so the caller's variable keeps this leading quote as well as
        ' receiving the result.
        string_to_modify = """" + string_to_modify
        pos_in_string = InStr(string_to_modify, "setup.exe")
        first_part = Left(string_to_modify, pos_in_string + 8)
        Dim second_part As String
        second_part = Mid(string_to_modify, pos_in_string + 10)
        add_quote = first_part + """" + " " + second_part
    End Function


    Public Function get_uninstall_drivers_string(ByRef driver_type As String)
        Dim hKey, lResult As Object
        Dim sUName As String

        sUName = ""

        If driver_type <> "Drivers Manager" Then
            ' Driver uninstall entries sit under CurrentVersion\COMObject, but "Drivers Manager"
            ' keeps its entry directly under its own key.
            lResult = RegOpenKeyEx(HKEY_LOCAL_MACHINE, "SOFTWARE\Zallanex Electric\" & driver_type & "\CurrentVersion\COMObject", 0, KEY_READ, hKey)
        Else
            lResult = RegOpenKeyEx(HKEY_LOCAL_MACHINE, "SOFTWARE\Zallanex Electric\" & driver_type, 0, KEY_READ, hKey)

        End If
        ' This overwrites the open result, so a failed open is only detected through the status of
        ' this query.
        lResult = QueryValueEx(hKey, "UninstallString", sUName)

        RegCloseKey(hKey)
        ' "false" marks a missing or empty uninstall entry; callers compare against this exact
        ' string.
        If lResult <> ERROR_SUCCESS Or Len(sUName) = 0 Then
            get_uninstall_drivers_string = "false"
        Else
            get_uninstall_drivers_string = sUName
        End If
    End Function

   
	
End Module
