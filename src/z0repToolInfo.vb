Option Strict Off
Option Explicit On

''' <summary>
''' One parsed command of a z0repTool script: command name, parameter count and parameters. It is
''' the entry z0formAction already parses, under the name z0repTool uses.
''' </summary>
Friend Class z0repToolInfo
    Inherits z0formActionInfo
End Class
