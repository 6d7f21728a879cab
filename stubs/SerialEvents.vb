' Stand-in for the serial event thread that Windows runs and Mono lacks: Mono's SerialPort never
' raises DataReceived. While a port that an open form holds is open and new bytes wait on it, this
' raises the port's DataReceived on another thread, as Windows does, and leaves the rest to the
' program's own handler. As a launcher: mono SerialEvents.exe plx2lm1.exe
Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

Public Module SerialEvents

    Private ReadOnly _onDataReceived As MethodInfo = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(SerialDataReceivedEventArgs)}, Nothing)
    Private _watcher As Thread

    ''' <summary>Runs the program named first, with the rest of the arguments, and raises its ports' events.</summary>
    Public Sub Main(ByVal args() As String)
        Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(args(0)))
        ' The program's own libraries come from its folder, as when it starts by itself.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim library As String = IO.Path.Combine(folder, New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(library), Assembly.LoadFrom(library), Nothing)
            End Function
        Start()
        AppDomain.CurrentDomain.ExecuteAssembly(args(0), args.Skip(1).ToArray())
    End Sub

    ''' <summary>Starts watching the open forms' ports, once.</summary>
    Public Sub Start()
        If _watcher IsNot Nothing Then Return
        _watcher = New Thread(AddressOf Watch) With {.IsBackground = True}
        _watcher.Start()
    End Sub

    Private Sub Watch()
        Dim chars As Object() = {Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {SerialData.Chars}, Nothing)}
        ' Bytes left waiting after the last event, so that only new bytes raise another.
        Dim waiting As New Dictionary(Of SerialPort, Integer)
        Do
            For Each port As SerialPort In FormPorts()
                Try
                    Dim count As Integer = If(port.IsOpen, port.BytesToRead, 0)
                    If count > If(waiting.ContainsKey(port), waiting(port), 0) Then
                        _onDataReceived.Invoke(port, chars)
                        count = If(port.IsOpen, port.BytesToRead, 0)
                    End If
                    waiting(port) = count
                Catch ex As Exception When Not port.IsOpen
                    ' closed while it was read
                    waiting(port) = 0
                End Try
            Next
            Thread.Sleep(10)
        Loop
    End Sub

    Private Function FormPorts() As List(Of SerialPort)
        Dim ports As New List(Of SerialPort)
        Try
            For Each form As Form In Application.OpenForms
                For Each field As FieldInfo In form.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
                    Dim port As SerialPort = TryCast(field.GetValue(form), SerialPort)
                    If port IsNot Nothing Then ports.Add(port)
                Next
            Next
        Catch ex As InvalidOperationException
            ' the forms changed while they were listed; the next round sees them
        End Try
        Return ports
    End Function

End Module
