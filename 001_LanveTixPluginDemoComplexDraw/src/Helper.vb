' Packs values into the ArrayList shapes the host reads: option descriptors as type, label and
' store name, and line points as x, y and color.
Imports LanveTixPlugin.Interfaces

Public Class Helper
    Dim pc As PluginClass
    Public Function addPluginOption(optionType As String, optionLabel As String, optionStoreName As String) As ArrayList
        ' Spaces and underscores are removed, so a store name of "line_width" becomes "linewidth".
        optionStoreName = optionStoreName.Replace(" ", "")
        optionStoreName = optionStoreName.Replace("_", "")
        Return New ArrayList(New String() {optionType, optionLabel, optionStoreName})
    End Function

    Public Function lcd2_addLine(xpos As Integer, ypos As Integer, color As Integer) As ArrayList
        Return New ArrayList(New Integer() {xpos, ypos, color})
    End Function

End Class
