Public Class Module1Tests
    Implements IDisposable
    ReadOnly h As Integer = ZMB_TCPConnectMDBServer("127.0.0.1", 5020, 1000)

    Sub Dispose() Implements IDisposable.Dispose
        ZMB_DisConnectMDBServer(h)
    End Sub

    <Fact> Sub Coils()
        Dim c() As Byte = {1, 0, 0, 1}, d(3) As Integer
        Assert.Equal(0, ZMB_WriteCoilMulitiple(h, 1, 10, 4, c(0), 1))
        ' Coil 11 is written with 5 but reads back as 1, so any nonzero value sets it.
        Assert.Equal(0, ZMB_WriteCoilSingle(h, 1, 11, 5, 2))
        Assert.Equal(0, ZMB_ReadCoil(h, 1, 10, 4, c(0), 3))
        Assert.Equal(0, ZMB_ReadInput(h, 1, 10, 4, d(0), 4))
        Assert.Equal(New Byte() {1, 1, 0, 1}, c)
        Assert.Equal(New Integer() {1, 1, 0, 1}, d)
    End Sub

    <Fact> Sub Registers()
        ' &HFFFES is the Short -2, and reading input registers into Integers returns it as 65534.
        Dim r() As Short = {1, &HFFFES, 3}, i(2) As Integer
        Assert.Equal(0, ZMB_WriteRegMulitiple(h, 1, 20, 3, r(0), 1))
        Assert.Equal(0, ZMB_WriteRegSingle(h, 1, 22, 7, 2))
        Assert.Equal(0, ZMB_ReadHoldReg(h, 1, 20, 3, r(0), 3))
        Assert.Equal(0, ZMB_ReadInputReg(h, 1, 20, 3, i(0), 4))
        Assert.Equal(New Short() {1, -2, 7}, r)
        Assert.Equal(New Integer() {1, 65534, 7}, i)
        Assert.NotEqual(0, ZMB_ReadHoldReg(h, 1, 100, 1, r(0), 5))
    End Sub

    <Fact> Sub RawRequest()
        ' A function 6 request for unit 1, register 30 and value 9, whose reply should echo the
        ' request.
        Dim q() As Byte = {1, 6, 0, 30, 0, 9}, r(9) As Byte, n As Integer
        Assert.Equal(0, ZMB_WriteCmdBuf(h, q(0), 6, 1))
        Assert.Equal(0, ZMB_ReadRecBuf(h, r(0), 10, n, 1))
        ' n holds the reply length, so r is cut to n bytes before comparing.
        ReDim Preserve r(n - 1)
        Assert.Equal(q, r)
    End Sub

    <Fact> Sub SerialLine()
        Dim s = ZMB_SerConnectMDBServer(0, "/tmp/zmodbus-rtu", 19200, 8, 2, 1, 0, 0, 0, 0, 1000), r(0) As Short
        Assert.Equal(0, ZMB_WriteRegSingle(s, 1, 5, 77, 1))
        Assert.Equal(0, ZMB_ReadHoldReg(s, 1, 5, 1, r(0), 2))
        Assert.Equal(77S, r(0))
        Assert.Equal(0, ZMB_DisConnectMDBServer(s))
        ' A handle used after disconnect must give a nonzero code.
        Assert.NotEqual(0, ZMB_ReadHoldReg(s, 1, 5, 1, r(0), 3))
    End Sub

    <Fact> Sub NothingListens()
        ' Connect reports failure by returning handle 0.
        Assert.Equal(0, ZMB_TCPConnectMDBServer("127.0.0.1", 5021, 500))
    End Sub
End Class
