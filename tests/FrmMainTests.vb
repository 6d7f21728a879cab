Imports System.Reflection
Imports System.Windows.Forms
Imports plx2lm1
Imports Xunit

' Each job of the program, through frmMain as the program runs it.

Public Class StartTests

    ''' <summary>
    ''' Rig writes config.xml before it creates frmMain, so the labels are expected to show the port
    ''' names from Rig.Config() as soon as the form is shown.
    ''' </summary>
    <Fact>
    Public Sub ShowsThePortsOfConfigXml()
        Using rig As New Rig(Rig.Config())
            Assert.Equal("IN: PLX.port", rig.Part("lblInPort").Text)
            Assert.Equal("OUT: LM1.port", rig.Part("lblOutPort").Text)
            Assert.NotNull(rig.Part("appNotifyIcon").Icon)
            Assert.NotNull(rig.Part("lblIco").Image)
        End Using
    End Sub

    <Fact>
    Public Sub LoadXmlConfigTakesOnlyAWholeConfig()
        Dim form As New frmMain
        ' Each call rewrites config.xml and then runs the private LoadXmlConfig on the same form,
        ' so the fields checked below hold what the last successful load left.
        Dim load As Func(Of String, Boolean) =
            Function(xml)
                Rig.WriteConfig(xml)
                Return CBool(GetType(frmMain).GetMethod("LoadXmlConfig", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {"config.xml"}))
            End Function
        ' Nothing makes WriteConfig delete config.xml, so a missing file is expected to give
        ' False.
        Assert.False(load(Nothing))
        ' Ports alone, with no afr_multiplier or lambda_offset, are not enough to pass.
        Assert.False(load("<plx2lm1><config><incoming_port>a</incoming_port><outgoing_port>b</outgoing_port></config></plx2lm1>"))
        ' A fractional lambda_offset, here 1.5, is expected to fail the load.
        Assert.False(load(Rig.Config(offset:="1.5")))
        Assert.True(load(Rig.Config(afr:="14.7", offset:="-5")))
        ' The multiplier 14.7 is expected to be kept as the Short 147, while the offset -5 is kept
        ' as -5.
        Assert.Equal(147S, GetType(frmMain).GetField("_afrMultiplier", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
        Assert.Equal(-5S, GetType(frmMain).GetField("_lambdaOffset", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
        form.Dispose()
    End Sub

    <Theory>
    <InlineData(False, "Unable to load config from xml.")>
    <InlineData(True, "Please set the correct ports in the config xml.")>
    Public Sub BadConfigSaysWhyAndQuitsWithoutOpeningAPort(ByVal hasConfig As Boolean, ByVal message As String)
        ' False deletes config.xml; True writes a config whose incoming port is a single space.
        Using rig As New Rig(If(hasConfig, Rig.Config(inPort:=" "), Nothing))
            ' The port is taken before the form is disposed so that it can still be checked
            ' afterwards.
            Dim spIn As Object = rig.Part("spIn")
            Assert.True(rig.WaitFor(Function() rig.Form.IsDisposed))
            ' While WaitFor pumps messages, the rig's timer closes each message box and keeps its
            ' text, so exactly one box is expected.
            Assert.Equal({message}, rig.Messages)
            Assert.False(spIn.IsOpen)
        End Using
    End Sub

End Class

Public Class ConnectTests

    <Fact>
    Public Sub OpensBothPortsAfterTheStart()
        Using rig As Rig = Rig.Connected()
            Assert.True(rig.Part("spIn").IsOpen)
            Assert.True(rig.Part("spOut").IsOpen)
            Assert.True(rig.Part("timerUpdate").Enabled)
            Assert.Same(rig.Part("comImg_on"), rig.Part("lblIco").Image)
            Assert.Same(rig.Part("comIco_on"), rig.Part("appNotifyIcon").Icon)
        End Using
    End Sub

    <Fact>
    Public Sub APortThatCannotOpenShowsTheError()
        ' No cable makes missing.port, so the outgoing port fails to open while the incoming one
        ' opens.
        Using rig As New Rig(Rig.Config(outPort:="missing.port"))
            Assert.True(rig.WaitFor(Function() rig.Part("lblInfo").Text = "Error"))
            Assert.NotEmpty(Assert.Single(rig.Messages))
            Assert.Same(rig.Part("comIco_err"), rig.Part("appNotifyIcon").Icon)
            Assert.False(rig.Part("timerUpdate").Enabled)
            ' readings still arriving on the open incoming port are counted and dropped
            rig.Plx.Write({128, 255}, 0, 2)
            ' The counters are read through late binding, so they can be compared with plain
            ' numbers.
            Assert.True(rig.WaitFor(Function() rig.Part("_inCount") = 1))
            rig.Plx.Write({128, 255}, 0, 2)
            Assert.True(rig.WaitFor(Function() rig.Part("_inCount") = 2))
            Assert.Equal(0.0, rig.Part("_outCount"))
        End Using
    End Sub

End Class

Public Class ConvertTests

    <Theory>
    <InlineData("14.7", "0", "81-92-04-0F")>
    <InlineData("10", "10", "01-64-04-19")>
    Public Sub AReadingGoesOutAsAnLm1Packet(ByVal afr As String, ByVal offset As String, ByVal head As String)
        Using rig As Rig = Rig.Connected(Rig.Config(afr:=afr, offset:=offset))
            ' Received blocks until all 16 bytes arrive, or it throws when Lm1's 3000 ms
            ' ReadTimeout runs out.
            rig.Plx.Write({128, 255}, 0, 2)
            Assert.Equal(head & "-00-00-00-00-00-00-00-00-00-00-00-00", rig.Received(16))
            Assert.True(rig.WaitFor(Function() rig.Part("_outCount") = 1))
            Assert.Equal(1.0, rig.Part("_inCount"))
        End Using
    End Sub

    <Theory>
    <InlineData("00-FF")>
    <InlineData("FE-FF")>
    <InlineData("FF-80")>
    <InlineData("80")>
    Public Sub NoValidReadingSendsNothing(ByVal bytes As String)
        Using rig As Rig = Rig.Connected()
            Dim data As Byte() = bytes.Split("-"c).Select(Function(b) Convert.ToByte(b, 16)).ToArray()
            rig.Plx.Write(data, 0, data.Length)
            Assert.True(rig.WaitFor(Function() rig.Part("_inCount") = 1))
            ' A condition that never holds turns WaitFor into a 300 ms pump, giving any late
            ' output time to reach Lm1 before it is checked.
            rig.WaitFor(Function() False, 300)
            Assert.Equal(0, rig.Lm1.BytesToRead)
            Assert.Equal(0.0, rig.Part("_outCount"))
        End Using
    End Sub

End Class

Public Class StatisticsTests

    <Fact>
    Public Sub TheWindowShowsThePacketCounts()
        Using rig As Rig = Rig.Connected()
            rig.Plx.Write({128, 255}, 0, 2)
            ' The first packet is read off Lm1. The second write is expected to count as input
            ' only, giving 2 in and 1 out.
            rig.Received(16)
            rig.Plx.Write({0, 255}, 0, 2)
            Assert.True(rig.WaitFor(Function() rig.Part("lblIn").Text = "2" AndAlso rig.Part("lblOut").Text = "1"))
        End Using
    End Sub

End Class

Public Class TrayTests

    <Fact>
    Public Sub AUserCloseHidesToTheTrayThatShowsTheWindowAgain()
        Using rig As New Rig(Rig.Config())
            ' The handler is private, so it is invoked by reflection with a Nothing sender.
            Dim doubleClick As MethodInfo = GetType(frmMain).GetMethod("appNotifyIcon_MouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' A close from the user is expected to hide the form, not dispose it.
            rig.Form.Close()
            Assert.False(rig.Form.Visible)
            Assert.False(rig.Form.IsDisposed)
            ' A right-button double-click is expected to leave the form hidden; only the left
            ' button shows it.
            doubleClick.Invoke(rig.Form, {Nothing, New MouseEventArgs(MouseButtons.Right, 2, 0, 0, 0)})
            Assert.False(rig.Form.Visible)
            doubleClick.Invoke(rig.Form, {Nothing, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
            Assert.True(rig.Form.Visible)
            rig.Form.Close()
            rig.Part("mnuOpen").PerformClick()
            Assert.True(rig.Form.Visible)
            Assert.Equal(FormWindowState.Normal, rig.Form.WindowState)
        End Using
    End Sub

End Class

Public Class ReconnectTests

    <Fact>
    Public Sub ReconnectZeroesTheCountsAndOpensThePortsAgain()
        Using rig As Rig = Rig.Connected()
            rig.Plx.Write({128, 255}, 0, 2)
            rig.Received(16)
            ' PerformClick runs the handler at once, so the counts and status are checked without
            ' waiting.
            rig.Part("mnuReconnect").PerformClick()
            Assert.Equal(0.0, rig.Part("_inCount"))
            Assert.Equal(0.0, rig.Part("_outCount"))
            Assert.Equal("Connected", rig.Part("lblInfo").Text)
            rig.Plx.Write({128, 255}, 0, 2)
            ' After reconnecting, the same reading gives the same packet as the 14.7, 0 case.
            Assert.Equal("81-92-04-0F-00-00-00-00-00-00-00-00-00-00-00-00", rig.Received(16))
        End Using
    End Sub

End Class

Public Class ExitTests

    <Fact>
    Public Sub ExitClosesThePortsFreesTheImagesAndEnds()
        Using rig As Rig = Rig.Connected()
            ' These are taken before Exit, because the form is disposed afterwards.
            Dim spIn As Object = rig.Part("spIn"), spOut As Object = rig.Part("spOut"), image As Object = rig.Part("comImg_on")
            rig.Part("mnuExit").PerformClick()
            Assert.True(rig.Form.IsDisposed)
            Assert.False(spIn.IsOpen)
            Assert.False(spOut.IsOpen)
            ' Once a System.Drawing image is disposed, reading Width throws ArgumentException,
            ' which shows that Exit freed it.
            Assert.Throws(Of ArgumentException)(Function() image.Width)
        End Using
    End Sub

End Class
