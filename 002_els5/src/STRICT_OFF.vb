' Wraps late-bound COM calls on client objects and an Excel application; Option Strict Off lets
' members such as SetELS5AppObject, ClientHandle and Version resolve at run time. Run_ELS_Client
' creates a client from its class name and passes it a ClientFunctions50 object. It then records
' the client's window handle in shared slot arrays that use the same index. The Excel helpers
' catch any error and return a fixed fallback value instead.
Option Strict Off
Option Explicit On
Module STRICT_OFF
  ''' <summary>
  ''' Both arrays run from index 0 to 7, and slot n of clntApp pairs with slot n of clntHWnd.
  ''' </summary>
  Public clntApp(7) As Object
  Public clntHWnd(7) As IntPtr

    Public Sub Run_ELS_Client(ByVal clntNr As Integer, ByVal clntPrjCls As String)
  On Error GoTo L1
  clntApp(clntNr) = CreateObject(clntPrjCls)
  ' A client that rejects the functions object is dropped, and its slot keeps no handle.
  If Not clntApp(clntNr).SetELS5AppObject(New ClientFunctions50) Then
    clntApp(clntNr) = Nothing
    Exit Sub
  End If
  clntHWnd(clntNr) = clntApp(clntNr).ClientHandle
L0:
  Exit Sub
L1:
  ' Slots above 3 are reported as DLL clients numbered from 1 (slot 4 shows "1"). Slots 0 to 3
  ' show as ELS clients 1 to 4.
  If clntNr > 3 Then
    Display_ErrMsg(Err, "Run_DLL_Client", clntPrjCls, CStr(clntNr - 3), False)
  Else
    Display_ErrMsg(Err, "Run_ELS_Client", clntPrjCls, CStr(clntNr + 1), False)
  End If
  Resume L0
    End Sub

    Public Function ExcelVersion(ByVal xlApp As Object) As String
  On Error GoTo erExit
  ExcelVersion = xlApp.Version
L0:
  Exit Function
erExit:
  Dim Nr As Integer = Err.Number
  Dim desc As String = Err.Description
  If DO_DEBUGMODE Then
    Dim we As String
    we = Hex(Nr)
    ' Error codes 5B and 80010001 stay silent even in debug mode.
    If we <> "5B" AndAlso we <> "80010001" Then
      MsgBox1("Error: 0x" & we & vbCrLf & desc, MsgBoxStyle.Exclamation, Format2("DEBUGMODE", "ExcelVersion"))
    End If
  End If
  ExcelVersion = "0.0"
  Resume L0
    End Function

    Public Function ExcelInternational1(ByVal xlApp As Object) As Integer
  On Error GoTo erExit
  ExcelInternational1 = valI(xlApp.International(1), False)
L0:
  Exit Function
erExit:
  Dim Nr As Integer = Err.Number
  Dim desc As String = Err.Description
  If DO_DEBUGMODE Then
    MsgBox1(desc, MsgBoxStyle.Exclamation, "DEBUGMODE")
  End If
  ExcelInternational1 = 49
  Resume L0
    End Function


    Public Function ExcelWorkBooksCount(ByVal xlApp As Object) As Integer
  On Error GoTo erExit
  ExcelWorkBooksCount = xlApp.Workbooks.Count
L0:
  Exit Function
erExit:
  Dim Nr As Integer = Err.Number
  Dim desc As String = Err.Description
  If DO_DEBUGMODE Then
    MsgBox1(desc, MsgBoxStyle.Exclamation, "DEBUGMODE")
  End If
  ExcelWorkBooksCount = 0
  Resume L0
    End Function

    ''' <summary>
    ''' Reads from the already open file number XF into the array, filling its current length.
    ''' </summary>
    Public Sub FileGet_bArray(ByVal XF As Integer, ByRef bArray() As Byte)
  FileGet(XF, bArray)
    End Sub

    ''' <summary>
    ''' Reads record recNr of file XF into the passed structure.
    ''' </summary>
    Public Sub FileGet_KG(ByVal XF As Integer, ByRef komgehRec As CONSTS.KomGehRecType, ByVal recNr As Long)
  FileGet(XF, komgehRec, recNr)
    End Sub

End Module
