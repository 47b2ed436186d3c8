Imports LanveTixPlugin
Imports LanveTixPlugin.Interfaces

Public Class PluginClass
    Implements LanveTixPlugin.Interfaces.IPlugin

    ' ATTENTION:
    ' This plugin is to be intended as a starter for developers that want to
    ' create a simple native plugin (with native we denote that any
    ' drawing will be done by LanveTix itself).
    ' A rich example is provided to help developers understand how LanveTix
    ' plugin system works. Remember that linked to main software there could
    ' be patches/bugfix that will need recompilation of your plugin.
    ' 
    ' FEEL FREE TO DRAW IN ANY WONDERFUL WAY YOU LIKE FOR AS LONG AS YOU WANT!

    ' variables OBBLIGATORIE
    Public testvar As Integer = 1
    ' Unique plugin ID
    Public pluginId As String = "uniquePluginID#123213."
    ' plugin name
    Public pluginName As String = "LanveTix Example Plugin: Simple Draw"
    ' Helper is called pseudo namespaced, it must be OBBLIGATORIO 
    ' because it is used to call methods from helper.vb
    Public Helper As New Helper
    ' Qui si memorizzano alcuni elementi da richiamare poi per tutta la classe
    ' Host Class  OBBLIGATORIA
    Dim objHost As IHost
    ' Initialize Phase

    Public Sub Initialize(ByVal Host As IHost) Implements IPlugin.Initialize
        ' ATTENZIONE
        ' Eventuali inizializzazioni particolari devono essere fatte in questa fase
        ' Host is stored so that the plugin can talk to the main application
        objHost = Host
    End Sub

    ' VARIABILI NECESSARIE
    ' Name to be used for the plugin (NOTE: stored configuration is made by this name)
    ReadOnly Property Name As String Implements IPlugin.Name
        Get
            ' Stored configuration is keyed by this name, and InternalGatherSensorsValues reads
            ' "unit" with it too.
            Return pluginName
        End Get
    End Property
    ' Display variable: the kind of screen used by the plugin
    ReadOnly Property Display As String Implements IPlugin.Display
        Get
            Return "lcdsys"
        End Get
    End Property
    ' Descrizione del plugin
    ReadOnly Property Description As String Implements IPlugin.Description
        ' brief description
        Get
            Return "This plugin performs a simple draw (done by lanvetix itself), so it actually just gathers sensors."
        End Get
    End Property
    ' ComboBox Options
    '
    ' With this method we add options to the interface that will be shown
    ' when user clicks on one of the plugin's objects

    Function ComboBoxes() As Hashtable Implements IPlugin.ComboBoxes
        '
        ' COMBOBOXES
        ' If you want to add some combo box option
        ' (this is basically to ask the user to choose from a list of options)
        ' use this method to do it.
        ' returns Hashtable
        '
        ' SECTION 1:
        ' a Hashtable that uses as key name pluginId + the option name
        ' of the relative option (the required combobox) that will contain all its items.
        '
        ' SECTION 2:
        ' this (new) Hashtable contains all the items that should appear on the combobox.
        ' The key is the option value, the value instead is the text
        ' that will be shown as item.
        '
        Dim comboOptions As New Hashtable
        '
        Dim comboTemp As New Hashtable
        '
        comboTemp.Add("celsius", "Celsius Unit")
        ' Only "celsius" is tested when values are gathered, so this key, like any other, gives
        ' the non-Celsius sample.
        comboTemp.Add("fahrenheit", "Fahrenheit Unit")
        '
        comboOptions.Add(pluginId & "unit", comboTemp)
        '
        Return comboOptions
    End Function


    ' PLUGIN OPTIONS As a hashtable 
    ' each member of the collection MUST HAVE as key a progressive integer starting from 0, 
    ' and values MUST BE collections as follows:
    ' (key1, Is option type, a string)
    ' (key2, this is the text that will be shown to the user on the UI, a string)
    ' (key3, this is the option name to be used for storing the option value, a string)
    '
    ' This section just defines the options available for the plugin, no
    ' value is stored at this time.
    '
    Function PluginOptions(ByVal pluginCurrentOptions As Hashtable) As Hashtable _
    Implements IPlugin.PluginOptions

        ' Keys must run 0, 1, ... as progressive integers. Option 1's type equals the ComboBoxes
        ' key pluginId & "unit", which ties it to the Celsius/Fahrenheit list.
        Dim tmpOptions As New Hashtable

        ' We are adding a note for the user
        tmpOptions.Add(0, Helper.addPluginOption(
                    "Text", "A note", "note"))

        ' We are adding an option to the current plugin.
        ' 1st param: Option Type ("YesNo" or "Text" or "pluginId & combobox id")
        ' 2nd param: Option visible name.
        ' 3rd param: Option setting/stored variable name.
        '            Spaces and _ are removed from it by the helper.
        '            Besides remember XML handles _ incorrectly.

        ' combobox example
        ' "pluginId" + "unit" must match the hashtable key of ComboBoxes() method
        tmpOptions.Add(1, Helper.addPluginOption(
                        pluginId & "unit", "Type of unit to use", "unit"))

        '
        ' MANDATORY:
        '	 which options should be shown when clicking on the plugin
        '    in the plugin chooser.
        ' REQUIRED:
        '  	 a collection of options type with its number,
        '	 label and setting storage name.
        '
        Return tmpOptions
    End Function

    ' PluginOptionsDefault() method
    ' As name suggests this method is used to set default
    ' values to the plugin options.
    '
    Function PluginOptionsDefault() As Hashtable _
    Implements IPlugin.PluginOptionsDefault
        '
        ' Prepare setting variables
        '
        Dim tmpDefaultOptions As New Hashtable
        '
        tmpDefaultOptions("unit") = "celsius"
        ' These keys match the storage names "unit" and "note" given in PluginOptions. "celsius"
        ' must stay a key of the unit combo list.
        tmpDefaultOptions("note") = "for demo purposes"
        '
        Return tmpDefaultOptions
        '
    End Function

    ' AvailableSensors method
    ' This is one of the most important function to be defined 
    ' in a plugin.
    ' In this method you define the list of every plugin's element
    ' that will be available to be added to a screen.

    Function AvailableSensors(ByVal pluginOptions As Hashtable) As Dictionary(Of String, String) _
    Implements IPlugin.AvailableSensors
        '
        ' First section is a simple debug message
        '
        objHost.DebugMessage("DemoPlugin - Listing the plugin elements available")
        '
        ' SECTION 1
        ' Building a list of elements
        '
        ' We select the option for unit now in order to 
        ' show different names between celsius or fahrenheit mode
        Dim unit As String = pluginOptions("unit")
        '
        Dim sensors As New Dictionary(Of String, String)
        '
        ' Here we add the element names to the software. 
        '
        sensors.Add(pluginId & "temp", "Temperature (in " & unit & ")")
        ' These keys must match the names checked in SensorHasCustomDraw, SetDefaultOptions and
        ' InternalGatherSensorsValues. The label uses the raw option value, so "celsius" gives
        ' "Temperature (in celsius)".
        sensors.Add(pluginId & "usage", "Usage")
        '
        Return sensors
    End Function

    ' LCDSys2_AvailableSensors(pluginOptions) method is used by
    ' plugins made for lcd2 screen.
    '
    Function LCDSys2_AvailableSensors(ByVal pluginOptions As Hashtable) As Dictionary(Of String, String) Implements IPlugin.LCDSys2_AvailableSensors
        '
        Return AvailableSensors(pluginOptions)
        '
    End Function

    '
    ' A convenience method to know whether the sensor has
    ' a custom draw method.

    Function SensorHasCustomDraw(ByVal sensor_name As String) As Boolean _
    Implements IPlugin.SensorHasCustomDraw
        ' Both sensor names and any other name return False, so the host draws every element
        ' itself.
        Select Case sensor_name
            Case pluginId & "temp", pluginId & "usage"
                Return False
        End Select
        Return False
    End Function

    ' A method where you can place your options
    '
    ' It is useful only if you want to set custom draw 
    '
    Function CreateOptions(ByVal sensor_name As String, ByVal elementData As Hashtable) As Hashtable Implements IPlugin.CreateOptions
        ' An empty table adds no element-specific options.
        Return New Hashtable
    End Function

    Function LCDSys2_CreateOptions(ByVal sensor_name As String, ByVal elementData As Hashtable) As Hashtable Implements IPlugin.LCDSys2_CreateOptions
        ' As with CreateOptions, lcdsys2 elements get no extra options.
        Return New Hashtable
    End Function

    '
    ' A method to set default options to a specific element
    '
    ' It is needed to set sensor specific options
    '
    Function SetDefaultOptions(ByVal sensor_name As String, ByVal elementData As Hashtable) As Hashtable Implements IPlugin.SetDefaultOptions
        ' This is logged for every element, whatever its sensor name, before any size defaults are
        ' set.
        objHost.DebugMessage("DemoPlugin - Added plugin element: " & sensor_name & " to the display screen")
        ' Temperature should have a larger element
        Select Case sensor_name
            ' Only the temperature element gets a size. Other sensors return elementData as
            ' received.
            Case pluginId & "temp"
                elementData("width") = 100
                elementData("height") = 41
                elementData("maxnum") = 5
        End Select
        '
        Return elementData
        '
    End Function

    'Function as wrapper to call a method of interest from the main code.
    '
    Public Function CallBacks(ByVal method As String) As Hashtable Implements IPlugin.CallBacks
        '
        ' Default values
        '
        Dim value As New Hashtable
        '
        Try
            '
            ' We could do with a switch case or if clause 
            ' if there is more than a single callback method 
            ' to be used
            Dim retval As Integer = 0
            ' This call only gets "value" set to 0.
            If (method = "willrequestvalues") Then
                ' Nothing to do before the values are requested
            Else
                ' Any other method name is a sensor name: its value
                ' is gathered and returned.
                retval = InternalGatherSensorsValues(method)
            End If
            ' This line runs only when no exception was thrown. A failed gather therefore returns
            ' an empty table with no "value" key.
            value("value") = retval
        Catch ex As Exception
            objHost.DebugMessage("Error grabbing action : " & method)
        End Try
        ' A table is always returned, never Nothing, even after an error.
        Return value
    End Function

    ' CORE METHOD FOR DRAWING
    ' Drawing is done by LanveTix itself, so nothing is returned here
    '
    Function DisplayOnLCD(ByVal sensor_name As String, ByVal elementData As Hashtable, ByVal pluginOptions As Hashtable, ByVal cacheRuns As Integer) As ArrayList Implements IPlugin.DisplayOnLCD

        ' An empty list draws nothing from here, so the host draws the element.
        Return New ArrayList
        '
    End Function

    ''' <summary>
    ''' This also returns an empty list, so lcdsys2 elements are drawn by the host too.
    ''' </summary>
    Function LCDSys2_DisplayOnLCD(ByVal sensor_name As String, ByVal elementData As Hashtable,
                                  ByVal pluginOptions As Hashtable, ByVal cacheRuns As Integer) As ArrayList _
                                  Implements IPlugin.LCDSys2_DisplayOnLCD
        ' Again here you can use the helper code (Helper.lcd2_addLine)
        ' to build the lines to draw.

        Return New ArrayList

    End Function

    ''' <summary>
    ''' The sample values are fixed. Temperature depends only on the stored unit, and usage is
    ''' always 55.
    ''' </summary>
    Public Function InternalGatherSensorsValues(ByVal sensorName As String) As String
        ' The lookup is keyed by pluginName, the same string Name reports. Renaming the plugin
        ' changes where "unit" is read from.
        Dim unit As String = objHost.AccessHost("plugin_options", pluginName, "unit", "")
        Select Case sensorName
            Case pluginId & "temp"
                Select Case unit
                    Case "celsius"
                        Return 50
                    ' Any unit other than "celsius" falls here and gets the second sample,
                    ' including "fahrenheit".
                    Case Else
                        Return 102
                End Select
            Case pluginId & "usage"
                Return 55
            ' Unknown sensor names give 0, and CallBacks passes that on as the value.
            Case Else
                Return 0
        End Select
    End Function
End Class
