' Each test writes its own desktop.txt for the user32 stand-in, calls APIs as a caller would and
' reads the desktop back. One class, so that they never run at once on the shared file.
Public Class APIsTests
    Private Shared Sub Desktop(ParamArray windows As String())
        File.WriteAllLines("desktop.txt", windows)
    End Sub

    Private Shared Function Shown() As String()
        Return File.ReadAllLines("desktop.txt").Select(Function(line) String.Join(" ", line.Split(" "c).Take(3))).ToArray()
    End Function

    <Fact>
    Public Sub HideitAndShowitSwitchTheTaskbarAndItsStartButton()
        Desktop("1 0 1 Shell_TrayWnd", "2 1 1 Button Start", "3 0 1 Other Mail")
        APIs.Hideit()
        Assert.Equal({"1 0 0", "2 1 0", "3 0 1"}, Shown())
        APIs.Showit()
        Assert.Equal({"1 0 1", "2 1 1", "3 0 1"}, Shown())
    End Sub

    <Fact>
    Public Sub VisibleitFalseHidesATopLevelStartButton()
        Desktop("11 0 1 Shell_TrayWnd", "12 0 1 Other Start", "13 0 1 Button Start")
        APIs.Visibleit = False
        Assert.Equal({"11 0 0", "12 0 1", "13 0 0"}, Shown())
    End Sub

    <Fact>
    Public Sub GetVistaStartMenuWndFindsTheWindowCaptionedStart()
        Desktop("21 0 1 Shell_TrayWnd", "22 0 1 Other", "23 0 1 Other Start")
        Assert.Equal(New IntPtr(23), APIs.GetVistaStartMenuWnd(New IntPtr(21)))
        APIs.Hideit()
        Assert.Equal({"21 0 0", "22 0 1", "23 0 0"}, Shown())
    End Sub

    <Fact>
    Public Sub GetParentOwnerReturnsTheTaskbarOfItsStartButton()
        Desktop("31 0 1 Shell_TrayWnd", "32 31 1 Button Start")
        Assert.Equal(31, APIs.GetParentOwner(32))
    End Sub
End Class
