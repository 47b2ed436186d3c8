' STAND-IN: the LanveTix host program's start. Loads a plugin DLL and drives each class in it
' that implements IPlugin (see Host.vb).
'   LanveTixHost.exe <plugin.dll> [ticks] [key=value ...]
' A key that names one of the plugin's options sets that option; any other key sets every
' element's data (x, y, width, lineDirection, ...).
Imports System.Reflection
Imports LanveTixPlugin.Interfaces

Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: LanveTixHost.exe <plugin.dll> [ticks] [key=value ...]")
            Return 1
        End If
        Dim ticks As Integer = 3
        Dim settings As New Hashtable
        For Each arg In args.Skip(1)
            If arg.Contains("=") Then
                settings(arg.Substring(0, arg.IndexOf("="))) = arg.Substring(arg.IndexOf("=") + 1)
            Else
                ticks = CInt(arg)
            End If
        Next
        Dim host As New Host
        For Each type In Assembly.LoadFrom(args(0)).GetTypes()
            If GetType(IPlugin).IsAssignableFrom(type) AndAlso Not type.IsInterface Then
                host.Run(CType(Activator.CreateInstance(type), IPlugin), ticks, settings.Clone())
            End If
        Next
        Return 0
    End Function

End Module
