' Reads and changes the IPv4 settings of local adapters through WMI, using late-bound COM objects
' from the winmgmts moniker. Both functions query IP-enabled Win32_NetworkAdapterConfiguration
' rows and act on the first adapter whose first address equals the given IP. Errors go to collErr,
' which fills ErrDesc and resumes at a shared cleanup label, so the function returns False.
Option Explicit On
Module GET_CHANGE_IP1
    Public Function GetIPData(ByVal sIPAddress As String, ByRef sSubNetMask As String, ByRef sGateway As String, ByRef sMACAddress As String, ByRef ErrDesc As String) As Boolean
        On Error GoTo collErr
        Dim objWMiService As Object = GetObject("winmgmts:\\.\root\cimv2")
        Dim Settings As String = "SELECT * FROM win32_NetworkAdapterConfiguration WHERE IPEnabled = true"
        Dim objItems As Object = objWMiService.execquery(Settings)
        Dim objItem As Object
        For Each objItem In objItems
            ' WMI array properties can be Null instead of an array, so each one is checked before
            ' it is indexed.
            If IsArray(objItem.IPaddress) = True Then
                If objItem.IPaddress(0) = sIPAddress Then
                    If IsArray(objItem.IPSubnet) = True Then
                        sSubNetMask = objItem.IPSubnet(0)
                    End If
                    If IsArray(objItem.DefaultIPGateway) = True Then
                        sGateway = objItem.DefaultIPGateway(0)
                    End If
                    sMACAddress = objItem.MACAddress
                    Exit For
                End If
            End If
        Next
        ' Also True when no adapter matched; in that case the ByRef outputs keep their incoming
        ' values.
        GetIPData = True
ExitFunction:
        objItems = Nothing
        objWMiService = Nothing
        Exit Function
collErr:
        ' Masking with 65535 keeps only the low 16 bits of the error number, since COM errors
        ' carry a full HRESULT.
        ErrDesc = "GetIPData - Error: " & (Err.Number And 65535) & " - " & Err.Description
        Resume ExitFunction
    End Function
    Public Function ChangeIP(ByVal sOldIP As String, ByVal sNewIP As String, ByVal sSubNetMask As String, ByVal sGateway As String, ByRef RebootRequired As Boolean, ByRef ErrDesc As String) As Boolean
        ' The WMI methods take arrays, so each value is wrapped in a one-element array.
        Dim arrIpAddresses(0) As Object
        Dim arrSubNetMasks(0) As Object
        Dim arrGateways(0) As Object
        Dim arrMetrics(0) As Object
        On Error GoTo collErr
        arrIpAddresses(0) = sNewIP
        arrSubNetMasks(0) = sSubNetMask
        arrGateways(0) = sGateway
        arrMetrics(0) = 1
        ' -1 marks that EnableStatic was not called.
        Dim lngReturnValueSBM As Integer = -1
        Dim lngReturnValueSGW As Integer = -1
        Dim objWMiService As Object = GetObject("winmgmts:\\.\root\cimv2")
        Dim Settings As String = "SELECT * FROM win32_NetworkAdapterConfiguration WHERE IPEnabled = true"
        Dim objItems As Object = objWMiService.execquery(Settings)
        Dim objItem As Object
        For Each objItem In objItems
            If IsArray(objItem.IPaddress) = True Then
                If objItem.IPaddress(0) = sOldIP Then
                    If sNewIP <> sOldIP Then
                        lngReturnValueSBM = objItem.EnableStatic(arrIpAddresses, arrSubNetMasks)
                        ' WMI returns 0 for success and 1 for success that needs a restart. Either
                        ' way the address now counts as changed, which lets the gateway step below
                        ' run.
                        If lngReturnValueSBM = 0 Or lngReturnValueSBM = 1 Then sOldIP = sNewIP
                    End If
                    If lngReturnValueSBM = 0 Or sNewIP = sOldIP Then
                        If IsArray(objItem.DefaultIPGateway) = True Then
                            If objItem.DefaultIPGateway(0) <> sGateway Then
                                ' The gateway is set only when the adapter already reports one,
                                ' that gateway differs from the new one, and the new one is not
                                ' empty.
                                If sGateway <> "" Then
                                    lngReturnValueSGW = objItem.SetGateways(arrGateways, arrMetrics)
                                End If
                            End If
                        End If
                    End If
                    Exit For
                End If
            End If
        Next
        ' The result depends only on EnableStatic. If sNewIP equals sOldIP, the value stays -1 and
        ' ChangeIP returns False even when SetGateways ran.
        Select Case lngReturnValueSBM
            Case 0
                ChangeIP = True
            Case 1
                RebootRequired = True
                ChangeIP = True
            Case Else
        End Select
ExitFunction:
        objItems = Nothing
        objWMiService = Nothing
        Exit Function
collErr:
        ErrDesc = "ChangeIP - Error: " & (Err.Number And 65535) & " - " & Err.Description
        Resume ExitFunction
    End Function
End Module
