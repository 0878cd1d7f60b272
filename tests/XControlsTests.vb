''' <summary>
''' These tests check XControls against the stub's pad state in Host. While UsingController is set,
''' the button checks follow Host.Pressed, and UpdateAnalogueSticksData copies Host.Sticks into the
''' four stick values. Without a controller, buttons answer False and the sticks stay 0.
''' PacketNumber reads 3 after two checks and goes from 9999 to 0 on the next one.
''' </summary>
Public Class XControlsTests
    Inherits WorldTest

    <Fact>
    Public Sub AnswersThePadAndReadsTheSticksWhileAControllerIsInUse()
        Host.UsingController = True
        Host.Pressed.Add(6)
        Host.Sticks = {1, 2, 3, 4}
        Dim pad As New XControls
        Assert.True(pad.isButtonDown(pad.BUTTON_BUMPER_RIGHT))
        Assert.False(pad.isButtonDown(pad.BUTTON_A))
        Assert.Equal(3, pad.PacketNumber)
        pad.UpdateAnalogueSticksData()
        Assert.Equal({1, 2, 3, 4}, {pad.leftSitck_x.Value, pad.leftSitck_y.Value, pad.rightStick_x.Value, pad.rightStick_y.Value})
    End Sub

    <Fact>
    Public Sub AnswersFalseAndKeepsTheSticksWithoutAControllerOrAfterTheWrap()
        Host.Pressed.Add(6)
        Host.Sticks = {1, 2, 3, 4}
        Dim pad As New XControls
        Assert.False(pad.isButtonDown(pad.BUTTON_BUMPER_RIGHT))
        pad.UpdateAnalogueSticksData()
        Assert.Equal(0, pad.leftSitck_x.Value)
        Host.UsingController = True
        pad.PacketNumber = 9999
        pad.isButtonDown(pad.BUTTON_A)
        Assert.Equal(0, pad.PacketNumber)
        pad.UpdateAnalogueSticksData()
        Assert.Equal(0, pad.leftSitck_x.Value)
    End Sub
End Class
