' Computes how long to wait for a device's reply and builds the description text shown when
' sending to a device. Get_WaitData adds a command-based time to a device-type time. It clears the
' module-level IPDeviceIncluded flag on each call, so the flag affects only the next call.
' Build_SendDeviceDesc fills LG text templates, adding device type and serial for DBA users. For
' handheld commands it looks up the handheld last read through dalvobex and the database, and
' returns an empty string if either lookup reports an error. HheldInDomcomIsPdaV21 reads the same
' handheld data.
Option Strict Off
Option Explicit On


Imports STKCom2
Imports SkWsock5
Partial Module DOMCOM1
    '---------------------------------------------------------------------------------------
    ' module    : DOMCOM1
    '---------------------------------------------------------------------------------------
    '

    Public Function Get_WaitData(ByVal DeviceTyp2 As String, ByVal cmd2 As String, ByVal DataRequestIncluded As Boolean _
                                 ) As Integer
        '-------------------------------------------------------------------------------
        ' function  : Get_WaitData
        ' Vers. 1.0  20.02.2003
        ' parameter : DeviceTyp2  (" ", "08", "09" ...)
        '             cmd2        ("F", "G", "H", "G8")
        '  Returns   : waittime  in ms
        ' Description : get waittime for waiting reply depending on command and devicetyp
        '  Sources   : 2.0 2.1 systemdescription
        '-------------------------------------------------------------------------------
        Dim wtime As Integer
        Dim wtime2 As Integer

        'special cases (abhh. von PC-> ELS_5 kommando)

        If DataRequestIncluded Then
            ' Answer: G08,D1,D2...,D7 2.1/D06.02.. o.k.
            wtime = 200
        Else
            ' A command that is not listed leaves wtime at 0, though the modem/IP extra below is
            ' still added.
            Select Case cmd2
                Case "F"
                    Select Case DeviceTyp2
                        Case "11"
                            wtime = 300
                        Case "12"
                            wtime = 200
                        Case "13"
                            wtime = 0
                        Case "14"
                            wtime = 0
                        Case Else
                            wtime = 0
                    End Select
                Case "G"
                    'changed only pmas support until now
                    wtime = 3000

                Case "H"
                    ' Answer: H08,D1,D2...,D7
                    'changed only pmas supported until now
                    wtime = 1200
                Case "G8"
                    wtime = 200
            End Select
            ' Adds a flat 300 ms for modem or IP links. For example, command "F" to type "11"
            ' gives 300 + 300 = 600 here.
            If ModemProgIsActive = True Or IPDeviceIncluded = True Then
                wtime = wtime + 300
            End If
        End If

        ' The result is the command time plus a time chosen by device type. For example, "F" to
        ' "11" with no modem or IP gives 300 + 700 = 1000 ms, and with IP it gives 600 + 700 =
        ' 1300 ms.
        Select Case DeviceTyp2
            Case "08", "09", "15", "16", "18", "21", "22", "24" _
            , "26", "2D", "2E", "2F", "48", "28", "29", "32", "34", "36", "3C" _
            , "3E", "3F", "40", "41", "42", "47", "49", "4B", "4D", "4F", "50", "53" _
             , "58", "5C", "62", "63", "6D", "71"
                wtime2 = 0      ' ELS_
                ' Also discards the command time and any modem/IP extra, so every listed type
                ' returns 0.
                wtime = 0       ' SKONTROL           
            Case "11"
                wtime2 = 700
            Case "12"
                wtime2 = 500
            Case "13"
                wtime2 = 300
            Case "14"
                wtime2 = MAX_TIMEOUT1

            Case Else
                ' Unlisted types, including the blank type, fall back to MAX_WAITDATA.
                wtime2 = MAX_WAITDATA
        End Select
        ' Resets the flag after use, so a caller must set it again before each call it should
        ' affect.
        IPDeviceIncluded = False
        Get_WaitData = wtime2 + wtime
    End Function

    ''' <summary>
    ''' Returns the text followed by two line breaks, or "" when a database lookup fails. DbError
    ''' reports which of the two happened.
    ''' </summary>
    Private Function Build_SendDeviceDesc(ByVal cmd2 As String, ByVal DeviceTyp As String, ByVal DeviceSNumber As String, _
                            ByVal DeviceDesc As String, ByVal IsHandheld As Boolean, ByRef DbError As Boolean) As String
        '-------------------------------------------------------------------------------
        ' function  : Build_SendDeviceDesc
        ' Vers. 1.0  20.02.2003
        ' parameter : cmd2
        '             IsHandheld:   true/false - device is or not an handheld
        '    used to build textlit-text for sending the device desc
        '  Returns   : s
        '  Sources   : 2.0 2.1 systemdescription
        '-------------------------------------------------------------------------------
        Dim DeviceDesc1 As String
        Dim DevDescHH As String
        Dim DevSNumberHH As String
        Dim DeviceDesc_HH As String = ""
        Dim DeviceTypeRead As String
        Dim LeserCode As String
        Dim DevTyp2 As String
        Dim DevSnr2 As String
        Dim GeraetDevNr As Integer
        Dim p_iNr As Integer
        Dim p_bcode As Byte
        DeviceTypeRead = ""
        ' build serialnr

        If IsHandheld = True Then
            ' newcondition for all other handhelds v2.1 / 29.03.2016
            Select Case cmd2
                ' For these commands the text describes both the addressed device and the handheld
                ' last read by dalvobex.
                Case "F", "G", "H", "I", "J", "T", "G8"
                    ' get last read hhd type
                    dalvobex.Get_HandheldDevice(p_bcode, p_iNr, GeraetDevNr)
                    ' Type and serial of the last-read handheld, formatted by hex0 with widths 2
                    ' and 8, are the keys for the device-number lookup below.
                    DevTyp2 = hex0(p_bcode, 2)
                    DevSnr2 = hex0(p_iNr, 8)

                    ' DeviceTypeRead and DeviceDesc_HH are only filled for DBA users, the only
                    ' branch that prints them.
                    If UserIsDBA = True Then
                        DeviceTypeRead = using2S("#.#", DevTyp2, DevSnr2)
                        DeviceDesc_HH = using2S("#.#", DeviceTyp, DeviceSNumber)
                    End If
                    ' Overwrites the device number that Get_HandheldDevice returned with the one
                    ' found in the database. DbError is then passed on to Get_DeviceDesc, which
                    ' may set it again.
                    GeraetDevNr = Get_GeraetDeviceNr(DevTyp2, DevSnr2, DbError)
                    If Not DbError Then
                        DevDescHH = Get_DeviceDesc(CStr(GeraetDevNr), DbError)
                        If DbError = False Then
                            If UserIsDBA = True Then
                                ' DBA users get two blocks separated by a blank line: the
                                ' addressed device in parentheses, then the handheld. Each block
                                ' uses template 759 with the description and the "type.serial"
                                ' pair.
                                DeviceDesc1 = "(" + using2S(LG(759), Trim(DeviceDesc), DeviceDesc_HH) + ")" + vbCrLf + vbCrLf
                                DeviceDesc1 = DeviceDesc1 + using2S(LG(759), Trim(DevDescHH), DeviceTypeRead)
                            Else
                                ' Other users get the same layout with template 758 and
                                ' descriptions only.
                                DeviceDesc1 = "(" + using1S(LG(758), Trim(DeviceDesc)) + ")" + vbCrLf + vbCrLf
                                DeviceDesc1 = DeviceDesc1 + using1S(LG(758), Trim(DevDescHH))
                            End If
                        Else
                            Build_SendDeviceDesc = ""
                            Exit Function
                        End If
                    Else
                        Build_SendDeviceDesc = ""
                        Exit Function
                    End If

                ' Other handheld commands describe only the addressed device, in the same format
                ' as the non-handheld branch.
                Case Else
                    'all other cases which request descriptions(return description)
                    If UserIsDBA = True Then
                        DeviceDesc_HH = using2S("#.#", DeviceTyp, DeviceSNumber)
                        DeviceDesc1 = using2S(LG(759), Trim(DeviceDesc), DeviceDesc_HH)
                    Else
                        DeviceDesc1 = using1S(LG(758), Trim(DeviceDesc))
                    End If
            End Select

        Else    ' no handheld
            If UserIsDBA = True Then
                DeviceDesc_HH = using2S("#.#", DeviceTyp, DeviceSNumber)
                DeviceDesc1 = using2S(LG(759), Trim(DeviceDesc), DeviceDesc_HH)
            Else
                DeviceDesc1 = using1S(LG(758), Trim(DeviceDesc))
            End If
            ' For type "18", characters 7 and 8 of the serial go through valHexStrB, and the
            ' result is appended in brackets after the leser label.
            If DeviceTyp = "18" Then
                LeserCode = CStr(valHexStrB(Mid(DeviceSNumber, 7, 2)))
                DeviceDesc1 = DeviceDesc1 + vbCrLf + "[" + leser + ": " + LeserCode + "]"
            End If
        End If

        Build_SendDeviceDesc = DeviceDesc1 + vbCrLf + vbCrLf
    End Function

    ''' <summary>
    ''' Returns True only when the last-read handheld has type "08" or "09" and a device number of
    ''' at least 21. Every other type leaves the default False.
    ''' </summary>
    Private Function HheldInDomcomIsPdaV21() As Boolean
        ' compare hheld-data in domcom in package ("had to be read in earlier version")
        Dim p_bCode As Byte
        Dim p_iNr As Integer
        Dim GeraetDevNr As Integer
        ' Only the type code and device number are used; the serial number is ignored.
        dalvobex.Get_HandheldDevice(p_bCode, p_iNr, GeraetDevNr)

        Select Case hex0(p_bCode, 2)
            Case "08", "09"
                HheldInDomcomIsPdaV21 = GeraetDevNr >= 21
        End Select
    End Function
End Module
