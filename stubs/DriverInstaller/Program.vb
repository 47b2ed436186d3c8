' STAND-IN: the driver package's install-driver.bat, a Windows batch file that cannot run here.
' stubs/serve.sh puts this program into the package under that name (Mono starts a managed .exe
' whatever its file name). It goes through the files beside it, as the real script signs and
' installs them (BelsaTra starts it in the package's folder), and prints the lines BelsaTra
' watches for.
Module Program

    Sub Main()
        Dim folder As String = Environment.CurrentDirectory
        Say("Installing the LCDSysInfo driver from " & folder)
        For Each file In IO.Directory.GetFiles(folder)
            Say(IO.Path.GetFileName(file) & " (" & New IO.FileInfo(file).Length & " bytes): Signability test complete.")
        Next
        Say("The following certificate was selected: LCDSysInfo driver (stand-in)")
        Say("CertUtil: -addstore command completed successfully.")
        Say("DRIVER INSTALLATION FINISHED")
    End Sub

    Sub Say(ByVal line As String)
        Console.WriteLine(line)
    End Sub

End Module
