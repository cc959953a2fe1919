' Plays the LED editor's caller: <chain> <x> <y> builds one step of each kind for that button and a
' copy of the play step, and prints what each holds.
Module Program
    Function Main(args As String()) As Integer
        ' Exactly three arguments are required; any other count prints the usage line and exits
        ' with code 2.
        If args.Length <> 3 Then
            Console.Error.WriteLine("usage: <chain> <x> <y>")
            Return 2
        End If
        ' Chain and y go through CInt, which throws on non-numeric text, while x stays a string
        ' and is passed to every constructor unchanged.
        Dim c = CInt(args(0)), x = args(1), y = CInt(args(2))
        ' The play step is built once so that the same instance sits in the array and is also
        ' cloned as the last entry.
        Dim play As New LEDStructure(x, CStr(y), Color.Red, "5", True, c, x, y, 2)
        ' The last integer of each constructor call matches the step's position in the array,
        ' which the tests expect to read back as Manage_index.
        Dim steps = New LEDStructure() {
            New LEDStructure(100, c, x, y, 0),
            New LEDStructure(x, CStr(y), c, x, y, 1),
            play,
            New LEDStructure(x, y, 1, 3, c, x, y, 3),
            New LEDStructure(Color.Empty, c + 1, c, x, y, 4),
            New LEDStructure(New Byte() {&H90, &H51, 5}, c, x, y, 5, New List(Of String)),
            New LEDStructure("next", c, x, y, 6, New Dictionary(Of String, String)),
            play.Clone()}

        For Each s In steps
            Dim fields As String
            ' feat holds an integer, so it is cast to the enum to choose which fields to print.
            Select Case CType(s.feat, Constant.Led_Feature)
                Case Constant.Led_Feature.MMLeadString
                    fields = "delay=" & s.delay
                Case Constant.Led_Feature.Waiting
                    fields = String.Format("x={0} y={1}", s.x, s.y)
                Case Constant.Led_Feature.Play
                    fields = String.Format("x={0} y={1} color={2} velocity={3} pulse={4}", s.x, s.y, s.color.Name, s.velocity, s.pulseMode)
                Case Constant.Led_Feature.MultiMode_Execute
                    fields = String.Format("x={0} y={1} mode={2} index={3}", s.x, s.y, s.mm_mode, s.mm_index)
                Case Constant.Led_Feature.OpenChainFromAnotherChain
                    fields = "chain=" & s.chain
                Case Constant.Led_Feature.LaunchPadRecieveBytes
                    ' BitConverter.ToString prints the bytes as hyphen-separated hex, such as
                    ' 90-51-05.
                    fields = "bytes=" & BitConverter.ToString(s.directByte)
                ' Only the OutScript kind reaches this branch.
                Case Else
                    fields = "outscript=" & s.outScript_Name
            End Select
            ' With the arguments 1 A 3 the tag prints as 1A3, which is chain, x and y joined.
            Console.WriteLine("{0} {1} {2}", CType(s.feat, Constant.Led_Feature), s.ButtonTagName, fields)
        Next
        Return 0
    End Function
End Module
