Imports LanveTixPlugin
Imports LanveTixPlugin.Interfaces
Public Class Helper
    ' This class provides utility functions to our plugin code, 
    ' it is useful if you have many functions and you want to keep 
    ' things simple on the main plugin class.
    '
    ' See plugin.vb for more information.

    Private pc As PluginClass

    ''' <summary>
    ''' Returns a three-item list in type, label, storage-name order. This is the layout
    ''' PluginOptions puts under each integer key.
    ''' </summary>
    Public Function addPluginOption(ByVal optionType As String, ByVal optionLabel As String, ByVal optionStoreName As String) As ArrayList
        ' We must do a basic check on the alphanumeric option name.
        ' Otherwise XML parsing will fail.
        ' Besides remember XML handles _ incorrectly.
        optionStoreName = optionStoreName.Replace(" ", "")
        ' For example, "cpu_temp max" becomes "cputempmax". Two names that differ only by spaces
        ' or underscores end up as the same storage name.
        optionStoreName = optionStoreName.Replace("_", "")
        Return New ArrayList(New String() {optionType, optionLabel, optionStoreName})
    End Function
    

    ''' <summary>
    ''' The three integers stay in xpos, ypos, color order.
    ''' </summary>
    Public Function lcd2_addLine(ByVal xpos As Integer, ByVal ypos As Integer, ByVal color As Integer) As ArrayList
        ' This is an all in one helper example. It would be nice to use it 
        ' as it reduces the size of the plugin.vb file when 
        ' dealing with gigantic amounts of lcdsys2 lcd screens.
        '
        ' This method returns a list storing the values of a line
        ' to be used later on into the plugin.vb code.
        '
        ' Happy coding  ^_^

        Return New ArrayList(New Integer() {xpos, ypos, color})
    End Function
End Class
