' Bridges two serial ports: each frame arriving on the incoming port is scanned for a byte marked
' by a following 255, converted to a voltage word plus a fixed header built from the configured
' multiplier, and written to the outgoing port. On load the form reads the port names and
' conversion values from an XML file next to the program and stops if any is missing. It then lets
' timerLoad open both ports once. SetStatus keeps the label, tray icon and counter timer
' consistent with the connection state. Closing from the window only hides it to the tray; the
' tray Exit item really closes it and releases ports and images.
Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Drawing

Public Class frmMain

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	' -----------------------------------------------------

    Private Enum StatusCodes
        ''' <summary>
        ''' The numeric values matter only inside SetStatus, which picks images, text and timer
        ''' state from them.
        ''' </summary>
        StatusError = 0
        StatusOff = 1
        StatusOn = 2
    End Enum

    ''' <summary>
    ''' Stays False so a user close hides to the tray; it is set True only just before a close that
    ''' must really end the form.
    ''' </summary>
    Private bAllowClose As Boolean = False
    ' ports
    Private _inPort As String = ""      'plx
    Private _outPort As String = ""     'lm-1
    ' conversion
    Private _afrMultiplier As Short = 0
    ''' <summary>
    ''' Both come from the config. The multiplier is stored in tenths and only its low eight bits
    ''' reach the output. The offset is added directly to the computed voltage word.
    ''' </summary>
    Private _lambdaOffset As Short = 0
    ''' <summary>
    ''' Raised on the serial event thread and shown every timerUpdate tick; ConnectPorts resets both
    ''' to zero.
    ''' </summary>
    Private _inCount As Double = 0
	Private _outCount As Double = 0
	''' <summary>
	''' Each read fills at most 16 bytes. Only bytes 0 to 5 of the outgoing buffer are ever set, yet
	''' all 16 are written.
	''' </summary>
	Private _inBuff(0 To 15) As Byte    ' byte buffer for incoming data
	Private _outBuff(0 To 15) As Byte   ' byte buffer for outgoing data
    ' images
    Private comImg_off As Bitmap = Nothing
    Private comImg_on As Bitmap = Nothing
    Private comImg_err As Bitmap = Nothing
    Private comIco_off As Icon = Nothing
    Private comIco_on As Icon = Nothing
    Private comIco_err As Icon = Nothing
    ' constants
    Private Const XML_CONFIG_FILE As String = "config.xml"
    Private Const XML_CONFIG_PATH As String = "/plx2lm1/config"


	' --------------------------------------------------------------------------
	' FUNCTIONS
	' --------------------------------------------------------------------------

    Private Function LoadXmlConfig(ByVal xmlFile As String) As Boolean
        Try
            ' A missing file, root node or element, or an unparsable offset all end in False,
            ' which the Load handler treats as fatal.
            If Not System.IO.File.Exists(xmlFile) Then
                Return False
            End If
            Dim xmlDoc As New XmlDocument
            ' With no resolver, the document cannot pull in external DTDs or entities while
            ' loading.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(xmlFile)
            Dim xmlConfig As XmlNode = xmlDoc.SelectSingleNode(XML_CONFIG_PATH)
            Dim xmlNode As XmlNode
            ' Item returns Nothing for an absent element, so the InnerText access throws and the
            ' Catch returns False.
            xmlNode = xmlConfig.Item("incoming_port")
            _inPort = xmlNode.InnerText
            xmlNode = xmlConfig.Item("outgoing_port")
            _outPort = xmlNode.InnerText
            xmlNode = xmlConfig.Item("afr_multiplier")
            ' Val reads the leading number and ignores the rest, e.g. "14.7" gives 147 and text
            ' with no number gives 0.
            _afrMultiplier = CType(Val(xmlNode.InnerText) * 10, Short)
            xmlNode = xmlConfig.Item("lambda_offset")
            ' Unlike the multiplier this must be a whole number in the Int16 range, or parsing
            ' fails.
            _lambdaOffset = Int16.Parse(xmlNode.InnerText)
            Return True
        Catch
            Return False
        End Try
    End Function


    Private Function GetResImg(ByVal imgName As String) As Bitmap
        Try
            ' A missing resource name yields Nothing, and a resource of another type throws and
            ' also yields Nothing.
            Return CType(My.Resources.ResourceManager.GetObject(imgName), Bitmap)
        Catch
            Return Nothing
        End Try
    End Function


    Private Function GetResIcon(ByVal iconName As String) As Icon
        Try
            Return CType(My.Resources.ResourceManager.GetObject(iconName), Icon)
        Catch
            Return Nothing
        End Try
    End Function


    Private Sub SetStatus(ByVal status As StatusCodes)
        ' Only the connected state enables timerUpdate, so the counter labels freeze at their last
        ' values otherwise.
        If status = StatusCodes.StatusError Then
            lblIco.Image = comImg_err
            appNotifyIcon.Icon = comIco_err
            lblInfo.Text = "Error"
            timerUpdate.Enabled = False
        ElseIf status = StatusCodes.StatusOff Then
            lblIco.Image = comImg_off
            appNotifyIcon.Icon = comIco_off
            lblInfo.Text = "No connection"
            timerUpdate.Enabled = False
        ElseIf status = StatusCodes.StatusOn Then
            lblIco.Image = comImg_on
            appNotifyIcon.Icon = comIco_on
            lblInfo.Text = "Connected"
            timerUpdate.Enabled = True
        End If
        ' Runs for every state, so the tray tooltip and label tooltip always match lblInfo.
        appNotifyIcon.Text = Me.Text & " :: " & lblInfo.Text
        lblIco.ToolTipText = "Status: " & lblInfo.Text
    End Sub


    Private Sub ConnectPorts()

        ' Closes whatever is open first, so a retry after a half-failed open starts from both
        ' ports closed.
        _inCount = 0
        _outCount = 0
        Try
            If spIn.IsOpen Then spIn.Close()
            If spOut.IsOpen Then spOut.Close()
        Catch
        End Try
        SetStatus(StatusCodes.StatusOff)
        ' Lets the form repaint the "No connection" state before Open, which can take a moment.
        Application.DoEvents()
        Try
            spIn.PortName = _inPort
            spIn.Open()
            spOut.PortName = _outPort
            spOut.Open()
            SetStatus(StatusCodes.StatusOn)
        Catch ex As Exception
            SetStatus(StatusCodes.StatusError)
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    Private Sub spIn_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles spIn.DataReceived

        ' Only character data is handled; end-of-file events are ignored.
        If e.EventType <> System.IO.Ports.SerialData.Chars Then
            Return
        End If
        spIn.Read(_inBuff, 0, _inBuff.Length)
        _inCount += 1
        ' Any bytes left after the 16-byte read are dropped so the next event starts from fresh
        ' data.
        If spIn.BytesToRead > 0 Then spIn.DiscardInBuffer()

        ' got data
        Dim afrByte As Byte
        Dim lambda As Double
        Dim pos As Integer = 0

        ' When no 255 is found the loop leaves pos at 16, which the check below rejects.
        For pos = 0 To _inBuff.Length - 1
            If _inBuff(pos) = 255 Then
                Exit For
            End If
        Next
        ' The marker must have a preceding byte, and that byte must lie in 1 to 253.
        If pos > 0 And pos < _inBuff.Length Then
            If _inBuff(pos - 1) > 0 And _inBuff(pos - 1) < 254 Then

                ' byte 0
                Dim b0 As Boolean() = {True, False, False, False, False, False, False, False, _
                      False, False, False, False, False, False, False, False}
                ' Byte 0 has bit 0 set and bit 7 from multiplier bit 0; byte 1 takes multiplier
                ' bits 1 to 7 in place with bit 0 clear. For 147 (0x93) this gives 0x81 then 0x92.
                Dim bitsB0 As New System.Collections.BitArray(b0)
                Dim bitsAfr As New Collections.BitArray(BitConverter.GetBytes(_afrMultiplier))
                bitsB0(7) = bitsAfr(0)
                bitsB0(9) = bitsAfr(1)
                bitsB0(10) = bitsAfr(2)
                bitsB0(11) = bitsAfr(3)
                bitsB0(12) = bitsAfr(4)
                bitsB0(13) = bitsAfr(5)
                bitsB0(14) = bitsAfr(6)
                bitsB0(15) = bitsAfr(7)

                ' byte 1
                afrByte = _inBuff(pos - 1)
                lambda = afrByte / 255
                ' The scale 0x5A8 is 1448 and the base 0x138 is 312. Byte 128 with offset 0 gives
                ' 0.50196 × 1448 + 312 = 1038.84, rounded to 1039 (0x040F). Bytes 1 to 253 span
                ' 318 to 1749.
                Dim mVolt As Short = CType(lambda * &H5A8 + &H138 + _lambdaOffset, Short)
                Dim b1b2() As Byte = BitConverter.GetBytes(mVolt)
                Dim voltBuff(0 To 1) As Byte
                ' BitConverter gives low byte first, so the swap sends the word high byte first:
                ' 0x04, 0x0F for 1039.
                voltBuff(0) = b1b2(1)
                voltBuff(1) = b1b2(0)
                Dim bitsB1B2 As New System.Collections.BitArray(voltBuff)

                ' byte 3
                Dim b3 As Boolean() = {False, False, False, False, False, False, False, False, _
                                       False, False, False, False, False, False, False, False}
                Dim bitsB3 As New System.Collections.BitArray(b3)

                ' copy
                bitsB0.CopyTo(_outBuff, 0)
                bitsB1B2.CopyTo(_outBuff, 2)
                bitsB3.CopyTo(_outBuff, 4)
                ' Write errors, including the 5 ms timeout and a closed port, are ignored; _outCount
                ' counts only completed writes.
                Try
                    If spOut.BytesToWrite > 0 Then spOut.DiscardOutBuffer()
                    spOut.Write(_outBuff, 0, _outBuff.Length)
                    _outCount += 1
                Catch
                End Try
            End If
        End If

    End Sub


	' --------------------------------------------------------------------------
	' EVENTs
	' --------------------------------------------------------------------------

    Private Sub appNotifyIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles appNotifyIcon.MouseDoubleClick

        ' Reacts only to the primary button, which is the right button when the system has the
        ' buttons swapped.
        If (e.Button = Windows.Forms.MouseButtons.Left And Not SystemInformation.MouseButtonsSwapped) Or _
        (e.Button = Windows.Forms.MouseButtons.Right And SystemInformation.MouseButtonsSwapped) Then
            Me.Show()
            WindowState = FormWindowState.Normal
        End If

    End Sub


    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Shutdown or other non-user closes skip the hide and go straight to cleanup even without
        ' bAllowClose.
        If Not bAllowClose And e.CloseReason = CloseReason.UserClosing Then
            ' hide to tray
            e.Cancel = True
            Me.Hide()
            Return
        Else
            ' close comm ports
            Try
                ' Close errors are ignored so the images and icons are still disposed.
                If spIn.IsOpen Then spIn.Close()
                If spOut.IsOpen Then spOut.Close()
            Catch
            End Try
            ' dispose images
            If comImg_off IsNot Nothing Then comImg_off.Dispose()
            If comImg_on IsNot Nothing Then comImg_on.Dispose()
            If comImg_err IsNot Nothing Then comImg_err.Dispose()
            ' dispose icons
            If comIco_off IsNot Nothing Then comIco_off.Dispose()
            If comIco_on IsNot Nothing Then comIco_on.Dispose()
            If comIco_err IsNot Nothing Then comIco_err.Dispose()
        End If

    End Sub


    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' timerLoad is stopped so no connection is tried, and bAllowClose lets Close end the form
        ' instead of hiding it.
        If Not LoadXmlConfig(XML_CONFIG_FILE) Then
            timerLoad.Enabled = False
            MessageBox.Show("Unable to load config from xml.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            bAllowClose = True
            Me.Close()
            Return
        End If

        ' Blank or whitespace-only port names count as unset.
        If _inPort.Trim() = "" Or _outPort.Trim() = "" Then
            timerLoad.Enabled = False
            MessageBox.Show("Please set the correct ports in the config xml.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            bAllowClose = True
            Me.Close()
            Return
        End If

        ' Any image or icon that fails to load stays Nothing, and SetStatus then shows no image
        ' for that state.
        comImg_off = GetResImg("com_off")
        comImg_on = GetResImg("com_on")
        comImg_err = GetResImg("com_err")

        comIco_off = GetResIcon("transfer_blk")
        comIco_on = GetResIcon("transfer_grn")
        comIco_err = GetResIcon("transfer_red")

        ' The status label is left as designed until timerLoad connects.
        appNotifyIcon.Icon = comIco_off
        lblInPort.Text = "IN: " & _inPort
        lblOutPort.Text = "OUT: " & _outPort

    End Sub


    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Minimizing sends the form to the tray; mnuOpen or a double click restores it.
        If WindowState = FormWindowState.Minimized Then
            Me.Hide()
        End If

    End Sub


    Private Sub mnuOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpen.Click

        Me.Show()
        WindowState = FormWindowState.Normal

    End Sub


    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        ' Without this flag the Close would only hide the form.
        bAllowClose = True
        Me.Close()

    End Sub


    Private Sub mnuReconnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReconnect.Click

        ConnectPorts()

    End Sub


    Private Sub timerLoad_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerLoad.Tick

        ' Disabled first so the connection attempt runs once, after the form has finished loading.
        timerLoad.Enabled = False
        ConnectPorts()

    End Sub


    Private Sub timerUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdate.Tick

        ' The format adds thousands separators and shows 0 for zero, e.g. 12345 as "12,345".
        lblIn.Text = Format(_inCount, "###,###,###,##0")
        lblOut.Text = Format(_outCount, "###,###,###,##0")

    End Sub

End Class
