Imports System.IO
Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports plx2lm1
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' frmMain shown as the program shows it, on the stand-ins of stubs/: a cable from PLX.port to a
''' stand-in PLX at PLX.device, one from LM1.port to a stand-in LM-1 at LM1.device, and the serial
''' events. Message boxes are closed as they open, and their texts kept.
''' </summary>
Friend Class Rig
    Implements IDisposable

    Public ReadOnly Form As frmMain
    Public ReadOnly Plx As SerialPort
    Public ReadOnly Lm1 As SerialPort
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly _cables As New List(Of Process)
    Private ReadOnly _boxCloser As New Windows.Forms.Timer With {.Interval = 50}

    Public Shared Function Config(Optional ByVal inPort As String = "PLX.port", Optional ByVal outPort As String = "LM1.port",
                                  Optional ByVal afr As String = "14.7", Optional ByVal offset As String = "0") As String
        Return $"<plx2lm1><config><incoming_port>{inPort}</incoming_port><outgoing_port>{outPort}</outgoing_port>" &
               $"<afr_multiplier>{afr}</afr_multiplier><lambda_offset>{offset}</lambda_offset></config></plx2lm1>"
    End Function

    ''' <summary>Writes config.xml, or deletes it for Nothing.</summary>
    Public Shared Sub WriteConfig(ByVal xml As String)
        If xml Is Nothing Then File.Delete("config.xml") Else File.WriteAllText("config.xml", xml)
    End Sub

    Public Sub New(ByVal xml As String)
        Try
            WriteConfig(xml)
            Plx = Device("PLX.port", "PLX.device")
            Lm1 = Device("LM1.port", "LM1.device")
            SerialEvents.Start()
            AddHandler _boxCloser.Tick, AddressOf CloseBoxes
            _boxCloser.Start()
            Form = New frmMain
            Form.Show()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>A rig whose form has opened both ports.</summary>
    Public Shared Function Connected(Optional ByVal xml As String = Nothing) As Rig
        Dim rig As New Rig(If(xml, Config()))
        Assert.True(rig.WaitFor(Function() rig.Part("lblInfo").Text = "Connected"))
        Return rig
    End Function

    Private Function Device(ByVal programEnd As String, ByVal deviceEnd As String) As SerialPort
        Dim cable As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/cable")
        ' A killed cable leaves its links behind.
        File.Delete(programEnd)
        File.Delete(deviceEnd)
        _cables.Add(Process.Start(New ProcessStartInfo(cable, programEnd & " " & deviceEnd) With {.UseShellExecute = False}))
        Assert.True(WaitFor(Function() File.Exists(programEnd) AndAlso File.Exists(deviceEnd)))
        Dim port As New SerialPort(deviceEnd) With {.ReadTimeout = 3000}
        port.Open()
        Return port
    End Function

    ''' <summary>A member of the form, by its name: a designer part or a private field.</summary>
    Public Function Part(ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim prop As PropertyInfo = GetType(frmMain).GetProperty(name, flags)
        Return If(prop IsNot Nothing, prop.GetValue(Form), GetType(frmMain).GetField(name, flags).GetValue(Form))
    End Function

    ''' <summary>Runs the form's messages until the condition holds or the time is up.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 3000) As Boolean
        Dim deadline As Date = Date.Now.AddMilliseconds(milliseconds)
        Do Until condition() OrElse Date.Now > deadline
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return condition()
    End Function

    ''' <summary>What the stand-in LM-1 receives, as hex.</summary>
    Public Function Received(ByVal count As Integer) As String
        Dim data(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            done += Lm1.Read(data, done, count - done)
        End While
        Return BitConverter.ToString(data)
    End Function

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Part("mnuExit").PerformClick()
        _boxCloser.Dispose()
        Plx?.Close()
        Lm1?.Close()
        For Each cable As Process In _cables
            cable.Kill()
            cable.WaitForExit()
        Next
    End Sub

End Class
