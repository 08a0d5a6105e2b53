''' <summary>
''' The types of Main's MainSettings and SAXSettings fields. The program keeps its settings in
''' SplitterSettings.dat (Main.LoadSettings/SaveSettings) and its projects in .vsp files, so
''' neither holds anything yet.
''' </summary>
Public Class MainSettingsC
End Class

Public Class SettingsSAXC
End Class
