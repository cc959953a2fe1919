Public Class Constant
    ''' <summary>
    ''' The kind of an LED step: each LEDStructure constructor sets feat to one of these.
    ''' </summary>
    Public Enum Led_Feature
        MMLeadString
        Waiting
        Play
        MultiMode_Execute
        OpenChainFromAnotherChain
        LaunchPadRecieveBytes
        OutScript
    End Enum
End Class
