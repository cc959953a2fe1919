''' <summary>
''' Checks that each of the seven LEDStructure constructors sets its expected feature kind, button
''' tag, index and kind-specific field, and that Clone gives a copy that keeps the same values but
''' no longer shares them with the original.
''' </summary>
Public Class LEDStructureTests
    <Fact>
    Public Sub EachConstructorBuildsItsKindOfStep()
        Dim steps = New LEDStructure() {
            New LEDStructure(250, 1, "A", 3, 0),
            New LEDStructure("4", "5", 1, "A", 3, 1),
            New LEDStructure("4", "5", Color.Red, "5", True, 1, "A", 3, 2),
            New LEDStructure("4", 5, 2, 7, 1, "A", 3, 3),
            New LEDStructure(Color.Empty, 6, 1, "A", 3, 4),
            New LEDStructure(New Byte() {&H90, &H51, 5}, 1, "A", 3, 5, New List(Of String)),
            New LEDStructure("next.txt", 1, "A", 3, 6, New Dictionary(Of String, String))}
        Dim kinds = New Constant.Led_Feature() {
            Constant.Led_Feature.MMLeadString, Constant.Led_Feature.Waiting, Constant.Led_Feature.Play,
            Constant.Led_Feature.MultiMode_Execute, Constant.Led_Feature.OpenChainFromAnotherChain,
            Constant.Led_Feature.LaunchPadRecieveBytes, Constant.Led_Feature.OutScript}

        ' Every step shares chain 1, x "A" and y 3, so each tag is 1A3, and the last constructor
        ' argument equals the array position.
        For i = 0 To 6
            Assert.Equal(CInt(kinds(i)), steps(i).feat)
            Assert.Equal("1A3", steps(i).ButtonTagName)
            Assert.Equal(i, steps(i).Manage_index)
        Next
        Assert.Equal(250.0, steps(0).delay)
        Assert.Equal(Color.Red, steps(2).color)
        Assert.True(steps(2).pulseMode)
        ' The multi-mode constructor is given y as the integer 5, yet the field is expected to
        ' read back as the string "5".
        Assert.Equal("5", steps(3).y)
        Assert.Equal(7, steps(3).mm_index)
        Assert.Equal(6, steps(4).chain)
        ' An empty colour passed to the chain-opening constructor is expected to come back as
        ' gray.
        Assert.Equal(Color.Gray, steps(4).color)
        Assert.Equal(&H51, steps(5).directByte(1))
        Assert.Equal("next.txt", steps(6).outScript_Name)
    End Sub

    <Fact>
    Public Sub CloneCopiesTheStep()
        Dim original As New LEDStructure("4", "5", Color.Red, "5", True, 1, "A", 3, 2)
        Dim copy = original.Clone()
        ' After x is changed on the copy, the original's x must still be "4", so the two do not
        ' share that field.
        copy.x = "8"
        Assert.Equal("4", original.x)
        Assert.Equal(original.velocity, copy.velocity)
        Assert.Equal(original.ButtonTagName, copy.ButtonTagName)
    End Sub
End Class
