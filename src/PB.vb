''' <summary>
''' Declares the entry points of the native PBOPC.dll as P/Invoke functions, with every string
''' marshaled as UTF-16 because of the Unicode modifier. Objects on the native side are passed
''' around as Integer handles that chain into each other: OpcConnect yields the server handle that
''' OpcAddGroup takes, and its group handle is what OpcAddItem takes. Item handles then feed the
''' typed read, write and array functions. A separate shutdown handle from OpcInitShutdown drives
''' the shutdown query and callback functions.
''' </summary>
Module PB

    'Connect to an OPC-Server
    Declare Unicode Function OpcConnect Lib "PBOPC.dll" (ByVal Servername As String, ByVal ServerNode As String) As Integer
    ''' <summary>
    ''' Takes the server handle returned by OpcConnect.
    ''' </summary>
    Declare Unicode Function OpcRelease Lib "PBOPC.dll" (ByVal OpcServer As Integer) As Integer

    'Create an OPC-Group
    Declare Unicode Function OpcAddGroup Lib "PBOPC.dll" (ByVal OpcServer As Integer, ByVal GroupName As String) As Integer

    'Remove an OPC-Group
    Declare Unicode Function OpcRemoveGroup Lib "PBOPC.dll" (ByVal GroupObject As Integer) As Integer

    'Create an OPC-Item
    Declare Unicode Function OpcAddItem Lib "PBOPC.dll" (ByVal GroupObject As Integer, ByVal AccessPath As String, ByVal ItemID As String) As Integer

    'Remove an OPC-Item
    Declare Unicode Function OpcRemoveItem Lib "PBOPC.dll" (ByVal ItemObject As Integer) As Integer

    'Returns the Datatype of the Item...
    Declare Unicode Function OpcGetItemDataType Lib "PBOPC.dll" (ByVal ItemObject As Integer) As Integer

    'Returns an Error-Number for the last function that failed
    Declare Unicode Function OpcGetLastError Lib "PBOPC.dll" () As Integer
    ''' <summary>
    ''' The marshaler copies the returned text and frees the native string with CoTaskMemFree, so
    ''' the DLL must allocate it that way. The same applies to OpcGetQualityText and OpcIsShutdownText.
    ''' </summary>
    Declare Unicode Function OpcGetErrorString Lib "PBOPC.dll" (ByVal OpcServer As Integer, ByVal ErrorNumber As Integer) As String
    ''' <summary>
    ''' qnr takes the quality value that the read functions return through pQuality.
    ''' </summary>
    Declare Unicode Function OpcGetQualityText Lib "PBOPC.dll" (ByVal qnr As Integer) As String

    'Read-Functions for every supported Datatype
    Declare Unicode Function OpcReadBool Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As Boolean, ByRef pQuality As Integer) As Integer
    ''' <summary>
    ''' Each read returns its value and quality through ByRef arguments, so the DLL writes into
    ''' caller-owned variables, and the Integer result is separate from both.
    ''' </summary>
    Declare Unicode Function OpcReadByte Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As Byte, ByRef pQuality As Integer) As Integer
    Declare Unicode Function OpcReadWord Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As Short, ByRef pQuality As Integer) As Integer
    Declare Unicode Function OpcReadLong Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As Integer, ByRef pQuality As Integer) As Integer
    ''' <summary>
    ''' A Date crosses the boundary as an OLE Automation DATE by default.
    ''' </summary>
    Declare Unicode Function OpcReadDate Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As Date, ByRef pQuality As Integer) As Integer
    Declare Unicode Function OpcReadFloat Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As Single, ByRef pQuality As Integer) As Integer
    ''' <summary>
    ''' Unlike the other reads, this one takes an extra Length argument between the result and the
    ''' quality.
    ''' </summary>
    Declare Unicode Function OpcReadString Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As String, ByVal Length As Integer, ByRef pQuality As Integer) As Integer
    ''' <summary>
    ''' An Object passed ByRef is marshaled as a pointer to a COM VARIANT.
    ''' </summary>
    Declare Unicode Function OpcReadVariant Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef pResult As Object, ByRef pQuality As Integer) As Integer

    'Write-Functions for every supported Datatype
    Declare Unicode Function OpcWriteBool Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByVal Value As Boolean) As Integer
    ''' <summary>
    ''' Each write passes its value by value and returns only an Integer status.
    ''' </summary>
    Declare Unicode Function OpcWriteByte Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByVal Value As Byte) As Integer
    Declare Unicode Function OpcWriteWord Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByVal Value As Short) As Integer
    Declare Unicode Function OpcWriteLong Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByVal Value As Integer) As Integer
    Declare Unicode Function OpcWriteDate Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByVal Value As Date) As Integer
    Declare Unicode Function OpcWritefloat Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByVal Value As Single) As Integer
    Declare Unicode Function OpcWriteString Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByVal Value As String) As Integer
    ''' <summary>
    ''' Unlike the typed writes, the variant is passed ByRef, so it goes in as a pointer to a
    ''' VARIANT.
    ''' </summary>
    Declare Unicode Function OpcWriteVariant Lib "PBOPC.dll" (ByVal ItemObject As Integer, ByRef Value As Object) As Integer

    'Array of Items
    Declare Unicode Function OpcReadItemArray Lib "PBOPC.dll" (ByVal ItemCount As Integer, ByRef ItemArray As Object, ByRef Values As Object, ByRef Qualitys As Object, ByRef Errors As Object) As Integer
    ''' <summary>
    ''' ItemCount gives how many entries the item, value and error arrays, each passed as a VARIANT,
    ''' are expected to hold.
    ''' </summary>
    Declare Unicode Function OpcWriteItemArray Lib "PBOPC.dll" (ByVal ItemCount As Integer, ByRef ItemArray As Object, ByRef Values As Object, ByRef Errors As Object) As Integer

    'Shutdown-Request
    Declare Unicode Function OpcInitShutdown Lib "PBOPC.dll" (ByVal OpcServer As Integer) As Integer
    ''' <summary>
    ''' Takes the shutdown handle returned by OpcInitShutdown, as do the next three functions.
    ''' </summary>
    Declare Unicode Function OpcReleaseShutdown Lib "PBOPC.dll" (ByVal ShutdownObject As Integer) As Integer
    ''' <summary>
    ''' A Boolean return is marshaled as a 4-byte Win32 BOOL.
    ''' </summary>
    Declare Unicode Function OpcIsShutdown Lib "PBOPC.dll" (ByVal ShutdownObject As Integer) As Boolean
    Declare Unicode Function OpcIsShutdownText Lib "PBOPC.dll" (ByVal ShutdownObject As Integer) As String
    ''' <summary>
    ''' The delegate is passed as a native function pointer, so the caller has to keep the delegate
    ''' instance referenced for as long as the DLL may call it, or the garbage collector can reclaim
    ''' it.
    ''' </summary>
    Declare Unicode Function OpcSetShutdownCallBack Lib "PBOPC.dll" (ByVal ShutdownObject As Integer, ByVal Callback As MyCallback) As Integer

    'Callback for OnShutdown-Event
    Delegate Function MyCallback(ByVal Reason As Integer) As Integer

End Module
