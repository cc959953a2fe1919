' Holds one LED-editor step as a mutable record: a Constant.Led_Feature kind in feat, the payload
' fields that kind uses, and the chain, x, y and index it is managed under. Each of the seven
' constructors sets feat, its own payload, color, delay and pulseMode, then builds ButtonTagName
' from the manage fields. Payload fields that a constructor does not set stay Nothing or 0. Clone
' gives a shallow copy for callers that need an independent record.
Imports System.Drawing

Public Class LEDStructure
    'LEDStructure's Data
    Public feat As Integer
    ''' <summary>
    ''' x and y are strings in every constructor that sets them; the multi-mode constructor converts
    ''' its Integer y with CStr, so 5 is stored as "5".
    ''' </summary>
    Public x As String
    Public y As String
    Public color As Color
    Public velocity As String 'Depends on Kind of Launch Pad (Ex : LP-X : 0-127)
    Public delay As Double
    Public pulseMode As Boolean
    ''' <summary>
    ''' Only the launchpad-bytes constructor sets this array, and it stores the caller's array
    ''' itself rather than a copy.
    ''' </summary>
    Public directByte As Byte()
    Public outScript_Name As String
    Public chain As Integer
    Public mm_mode As Integer
    Public mm_index As Integer

    'LEDStructure's Self Management Data
    Public Manage_chain As Integer
    ''' <summary>
    ''' Only Manage_x is a string among the manage fields, so the tag name can mix letters with the
    ''' numeric chain and y.
    ''' </summary>
    Public Manage_x As String
    Public Manage_y As Integer
    Public Manage_index As Integer
    ''' <summary>
    ''' Built by concatenating chain, Manage_x and Manage_y with no separator, e.g. chain 1, x "A",
    ''' y 3 gives "1A3".
    ''' </summary>
    Public ButtonTagName As String

    'Add MultiMode Command Button
    Sub New(delay_ As Integer, manage_c_ As Integer, manage_x_ As String, manage_y_ As Integer, manage_index_ As Integer)
        ' This multi-mode lead step sets no x or y and is the only constructor that takes a delay;
        ' the Integer argument is widened into the Double field.
        Me.feat = Constant.Led_Feature.MMLeadString

        Me.delay = delay_

        Me.color = Drawing.Color.Gray
        Me.pulseMode = False

        'Set Manage Data
        Me.Manage_chain = manage_c_
        Me.Manage_x = manage_x_
        Me.Manage_y = manage_y_
        Me.Manage_index = manage_index_

        Me.ButtonTagName = String.Join(String.Empty, New String() {CStr(Me.Manage_chain), Me.Manage_x, CStr(Me.Manage_y)})
    End Sub

    'Add Waiting Button
    Sub New(x_ As String, y_ As String, manage_c_ As Integer, manage_x_ As String, manage_y_ As Integer, manage_index_ As Integer)
        ' A waiting step keeps its x and y but has delay 0 and the default gray color.
        Me.feat = Constant.Led_Feature.Waiting

        Me.x = x_
        Me.y = y_

        Me.color = Drawing.Color.Gray
        Me.delay = 0
        Me.pulseMode = False

        'Set Manage Data
        Me.Manage_chain = manage_c_
        Me.Manage_x = manage_x_
        Me.Manage_y = manage_y_
        Me.Manage_index = manage_index_

        Me.ButtonTagName = String.Join(String.Empty, New String() {CStr(Me.Manage_chain), Me.Manage_x, CStr(Me.Manage_y)})
    End Sub

    'Add Play Button
    Sub New(x_ As String, y_ As String, color_ As Drawing.Color, velocity_ As String, pulse_ As Boolean, manage_c_ As Integer, manage_x_ As String, manage_y_ As Integer, manage_index_ As Integer)
        ' Play is the only kind whose color, velocity and pulseMode come from the caller; every
        ' other constructor forces Gray and False.
        Me.feat = Constant.Led_Feature.Play
        Me.x = x_
        Me.y = y_
        Me.color = color_
        Me.velocity = velocity_
        Me.pulseMode = pulse_
        Me.delay = 0

        'Set Manage Data
        Me.Manage_chain = manage_c_
        Me.Manage_x = manage_x_
        Me.Manage_y = manage_y_
        Me.Manage_index = manage_index_

        Me.ButtonTagName = String.Join(String.Empty, New String() {CStr(Me.Manage_chain), Me.Manage_x, CStr(Me.Manage_y)})
    End Sub

    'Add Multi-Mode Button
    Sub New(x_ As String, y_ As Integer, mode As Integer, index As Integer, manage_c_ As Integer, manage_x_ As String, manage_y_ As Integer, manage_index_ As Integer)
        ' mm_mode and mm_index are stored as given; nothing here checks their range.
        Me.feat = Constant.Led_Feature.MultiMode_Execute
        Me.mm_index = index
        Me.mm_mode = mode
        Me.x = x_
        Me.y = CStr(y_)
        Me.color = Drawing.Color.Gray
        Me.delay = 0
        Me.pulseMode = False

        'Set Manage Data
        Me.Manage_chain = manage_c_
        Me.Manage_x = manage_x_
        Me.Manage_y = manage_y_
        Me.Manage_index = manage_index_

        Me.ButtonTagName = String.Join(String.Empty, New String() {CStr(Me.Manage_chain), Me.Manage_x, CStr(Me.Manage_y)})
    End Sub

    'Add chain Button
    Sub New(dummy As Drawing.Color, chain_ As Integer, manage_c_ As Integer, manage_x_ As String, manage_y_ As Integer, manage_index_ As Integer)
        ' The dummy Color is never read; its type only selects this overload over the waiting-step
        ' constructor, which starts with a String.
        Me.feat = Constant.Led_Feature.OpenChainFromAnotherChain
        Me.chain = chain_
        Me.color = Drawing.Color.Gray
        Me.delay = 0
        Me.pulseMode = False

        'Set Manage Data
        Me.Manage_chain = manage_c_
        Me.Manage_x = manage_x_
        Me.Manage_y = manage_y_
        Me.Manage_index = manage_index_

        Me.ButtonTagName = String.Join(String.Empty, New String() {CStr(Me.Manage_chain), Me.Manage_x, CStr(Me.Manage_y)})
    End Sub

    'Add Launchpad-Recieve-Bytes Button
    Sub New(LP_Bytes As Byte(), manage_c_ As Integer, manage_x_ As String, manage_y_ As Integer, manage_index_ As Integer, dummy As System.Collections.Generic.List(Of String))
        ' The dummy list is never read; only its type tells this overload apart.
        Me.feat = Constant.Led_Feature.LaunchPadRecieveBytes
        Me.directByte = LP_Bytes
        Me.color = Drawing.Color.Gray
        Me.delay = 0
        Me.pulseMode = False

        'Set Manage Data
        Me.Manage_chain = manage_c_
        Me.Manage_x = manage_x_
        Me.Manage_y = manage_y_
        Me.Manage_index = manage_index_

        Me.ButtonTagName = String.Join(String.Empty, New String() {CStr(Me.Manage_chain), Me.Manage_x, CStr(Me.Manage_y)})
    End Sub

    'Add Outscript Button
    Sub New(out_script_name As String, manage_c_ As Integer, manage_x_ As String, manage_y_ As Integer, manage_index_ As Integer, dummy As System.Collections.Generic.Dictionary(Of String, String))
        ' The dummy dictionary is never read; its type only picks this overload.
        Me.feat = Constant.Led_Feature.OutScript
        Me.outScript_Name = out_script_name
        Me.color = Drawing.Color.Gray
        Me.delay = 0
        Me.pulseMode = False

        'Set Manage Data
        Me.Manage_chain = manage_c_
        Me.Manage_x = manage_x_
        Me.Manage_y = manage_y_
        Me.Manage_index = manage_index_

        Me.ButtonTagName = String.Join(String.Empty, New String() {CStr(Me.Manage_chain), Me.Manage_x, CStr(Me.Manage_y)})
    End Sub

    Public Function Clone() As LEDStructure
        ' MemberwiseClone copies each field, so Color and the numbers become independent, but
        ' directByte still points to the same array; assign a new array rather than editing bytes
        ' if only one copy should change.
        Return DirectCast(Me.MemberwiseClone, LEDStructure)
    End Function
End Class
