''' <summary>
''' Settings load and save either from an XML string or per ptObject.
''' </summary>
Public Interface ISettings


    Sub SalvaSetting(ByVal _xmlAppSetting As String)
    Sub Load()

    Sub SalvaSetting(ByRef obj As ptObject)
    Sub Load(ByVal obj As ptObject)
    Function getCountProperties()


End Interface
