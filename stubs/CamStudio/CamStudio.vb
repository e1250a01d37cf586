' CamStudio+'s plain stand-in: it records nothing. Its window sends the text typed in its box to
' the add-in as one UDP datagram on Enter, and lists each datagram that the add-in sends back.
Module CamStudio
    Sub Main()
        Dim udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 10001))
        Dim box As New TextBox With {.Dock = DockStyle.Top}
        Dim received As New ListBox With {.Dock = DockStyle.Fill}
        Dim window As New Form With {.Text = "CamStudio+"}
        window.Controls.Add(received)
        window.Controls.Add(box)
        AddHandler box.KeyDown,
            Sub(sender, e)
                If e.KeyCode = Keys.Enter Then
                    Dim data = Encoding.UTF8.GetBytes(box.Text)
                    udp.Send(data, data.Length, New IPEndPoint(IPAddress.Loopback, 10000))
                    box.Clear()
                End If
            End Sub
        Dim listen As New Thread(
            Sub()
                Do
                    Dim sender As IPEndPoint = Nothing
                    Dim text = Encoding.UTF8.GetString(udp.Receive(sender))
                    received.Invoke(Sub() received.Items.Add(text))
                Loop
            End Sub) With {.IsBackground = True}
        listen.Start()
        Application.Run(window)
    End Sub
End Module
