' Contract for saving and loading settings, from a string or a ptObject, plus counting properties.
Imports System

Public Interface ISettings
    Sub SalvaSetting(ByVal _xmlAppSetting As String)
    Sub Load()
    Sub SalvaSetting(ByRef obj As ptObject)
    Sub Load(ByVal obj As ptObject)
    Function getCountProperties()
End Interface
