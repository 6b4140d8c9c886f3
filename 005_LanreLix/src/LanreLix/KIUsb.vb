Namespace LanreLix.KIUsb
''' <summary>
''' The two terminals of a link, numbered as the settings number them (ConnectedMeter,
''' RefLocation).
''' </summary>
Public Enum TerminalSel
    TerA = 1
    TerB = 2
End Enum
End Namespace
