''' <summary>
''' Connects to the host and port given as arguments and exits with code 1 on handle 0, then writes
''' 10 20 30 to registers 0–2, reads them back and prints them.
''' </summary>
Module Program
    Sub Main(args() As String)
        Dim h = ZMB_TCPConnectMDBServer(args(0), CInt(args(1)), 1000), w() As Short = {10, 20, 30}, r(2) As Short
        If h = 0 Then Console.WriteLine("Can't connect") : Environment.Exit(1)
        ZMB_WriteRegMulitiple(h, 1, 0, 3, w(0), 1)
        ZMB_ReadHoldReg(h, 1, 0, 3, r(0), 2)
        Console.WriteLine(String.Join(" ", r))
        ZMB_DisConnectMDBServer(h)
    End Sub
End Module
