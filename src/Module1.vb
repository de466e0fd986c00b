''' <summary>
''' Declares entry points into ZModbusSdk.dll for acting as a Modbus client. A TCP or serial connect
''' call returns an Integer that the other calls take as hHandle, and ZMB_DisConnectMDBServer
''' releases it. Reads and writes address a device by nID and a range by nStartAddr and nCount.
''' </summary>
Public Module Module1
    Public Declare Function ZMB_TCPConnectMDBServer Lib "ZModbusSdk.dll" _
        (ByVal szip As String, ByVal nPort As Integer, ByVal nTimeOut As Integer) As Integer
    Public Declare Function ZMB_SerConnectMDBServer Lib "ZModbusSdk.dll" _
        (ByVal iRtuAscii As Integer, ByVal szcom As String, ByVal iBautRate As Integer, _
         ByVal iByteSize As Integer, ByVal iParity As Integer, ByVal iStopBits As Integer, _
         ByVal iDtrCtl As Integer, ByVal iRtsCtl As Integer, ByVal iCtsCtl As Integer, _
         ByVal iDsrCtl As Integer, ByVal iResponse As Integer) As Integer

    Public Declare Function ZMB_DisConnectMDBServer Lib "ZModbusSdk.dll" _
        (ByVal hHandle As Integer) As Integer
    ''' <summary>
    ''' bRetArr is ByRef to one Byte, so callers pass the first element of an array they have
    ''' already allocated. The native code writes the results into that array starting at that
    ''' element.
    ''' </summary>
    Public Declare Function ZMB_ReadCoil Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
         ByVal nCount As Integer, ByRef bRetArr As Byte, ByVal nTranID As Integer) As Integer
    ''' <summary>
    ''' The element type differs between reads: Integer here, Byte for coils and Short for holding
    ''' registers. The caller's array must use the declared type so each result lands in its own
    ''' element.
    ''' </summary>
    Public Declare Function ZMB_ReadInput Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
         ByVal nCount As Integer, ByRef bRetArr As Integer, ByVal nTranID As Integer) As Integer
    Public Declare Function ZMB_ReadHoldReg Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
         ByVal nCount As Integer, ByRef bRetArr As Short, ByVal nTranID As Integer) As Integer
    Public Declare Function ZMB_ReadInputReg Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
         ByVal nCount As Integer, ByRef bRetArr As Integer, ByVal nTranID As Integer) As Integer

    ''' <summary>
    ''' The coil value goes by value as an Integer. Only the multiple-write form takes a buffer.
    ''' </summary>
    Public Declare Function ZMB_WriteCoilSingle Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
         ByVal nCoilData As Integer, ByVal nTranID As Integer) As Integer
    Public Declare Function ZMB_WriteCoilMulitiple Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
         ByVal nCount As Integer, ByRef pBuf As Byte, ByVal nTranID As Integer) As Integer
    Public Declare Function ZMB_WriteRegSingle Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
         ByVal nRegData As Integer, ByVal nTranID As Integer) As Integer
    ''' <summary>
    ''' pBuf is the first Short of the register values to send. nCount says how many elements the
    ''' native code reads from it.
    ''' </summary>
    Public Declare Function ZMB_WriteRegMulitiple Lib "ZModbusSdk.dll" _
          (ByVal hHandle As Integer, ByVal nID As Integer, ByVal nStartAddr As Integer, _
          ByVal nCount As Integer, ByRef pBuf As Short, ByVal nTranID As Integer) As Integer

    Public Declare Function ZMB_WriteCmdBuf Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByRef pBuf As Byte, ByVal nBufLen As Integer, _
         ByVal nTranID As Integer) As Integer
    ''' <summary>
    ''' nBufLen gives the size of pBuf, and the native code sets pReadLen through its ByRef
    ''' reference.
    ''' </summary>
    Public Declare Function ZMB_ReadRecBuf Lib "ZModbusSdk.dll" _
         (ByVal hHandle As Integer, ByRef pBuf As Byte, ByVal nBufLen As Integer, _
         ByRef pReadLen As Integer, ByVal nTranID As Integer) As Integer
End Module
