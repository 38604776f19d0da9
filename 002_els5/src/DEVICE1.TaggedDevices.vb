' Loads the devices whose numbers appear in DeviceList into the shared xdevice array, one entry
' per returned row from index 1, ordered by type and then serial number or description. The
' CheckMandant flag is switched off while the device total is counted and switched back on before
' the rows are read. Type "42" devices take their effective type from a further lookup, and some
' types also fetch an SPS configuration number.
Option Strict Off
Option Explicit On
Partial Module DEVICE1

    ''' <summary>
    ''' TaggedDevices goes in as the row capacity (0 means use the total device count) and comes
    ''' back as the number of rows loaded. Returns True only for a non-empty list with every read
    ''' succeeding; an empty list returns False with all outputs reset.
    ''' </summary>
    Public Function Get_TaggedDevices(ByVal DeviceList As String, ByRef TaggedDevices As Integer, ByRef IsHandheld As Boolean, ByRef IsModem As Boolean, ByRef DbError As Boolean, Optional ByVal TypSNrOrder As Boolean = False) As Boolean
        Dim MaxDevice As Integer

        MaxDevice = TaggedDevices
        TaggedDevices = 0
        IsHandheld = False
        IsModem = False
        DbError = False
        If Not (DeviceList = "") Then
            Dim myWrkData2(,) As String
            Dim qFlds, qTabl, qGBy, qWher As String
            Dim qOrdr As String
            Dim nrRowsX As Integer, maxFlds As Integer, NoData As Boolean
            Dim HasCheckMandant As Boolean

            ' Remembers the caller's CheckMandant setting so it can be restored on both the
            ' count-error exit and before the row read.
            If CheckMandant = True Then
                HasCheckMandant = True
                CheckMandant = False
            End If
            If MaxDevice = 0 Then
                MaxDevice = Get_Count("quadalin.Devices", "", 1, DbError)
                If DbError Then
                    CheckMandant = HasCheckMandant
                    Exit Function
                End If
            End If
            qTabl = "quadalin.VDevices"
            qFlds = "DeviceNr,DeviceTyp,DeviceSerienNr,LeserNr,TCP_HostAdresse,TCP_HostPort,Beschreibung,SP_EreigLogs,SP_Ereignis,Max_Transponder,ZE_Buchung,MandantNr,LineNr,DX_S2,FTagKalenderNr"
            qWher = using1S("where DeviceNr in (#)", DeviceList)
            If TypSNrOrder = True Then
                qOrdr = "order by DeviceTyp,DeviceSerienNr"
            Else
                qOrdr = "order by DeviceTyp,Beschreibung,LeserNr"
            End If
            maxFlds = 15
            ' Rows and fields are used 1-based, so index 0 stays unused; field 15 is
            ' FTagKalenderNr, the fifteenth name in qFlds.
            ReDim myWrkData2(MaxDevice, maxFlds)
            If HasCheckMandant = True Then
                CheckMandant = True
            End If
            If Not ReadXRowsXFields(qTabl, qFlds, qWher, qOrdr, maxFlds, MaxDevice, myWrkData2, 100, nrRowsX, NoData, 0, 0) Then
                Erase myWrkData2
                DbError = True
                Exit Function
            End If
            If nrRowsX > 0 Then
                Dim n As Integer
                Dim devTyp As String

                ' ReDim discards any devices loaded by an earlier call, leaving entries 1 to
                ' nrRowsX.
                ReDim xdevice(nrRowsX)
                For n = 1 To nrRowsX
                    xdevice(n).Initialize()
                    xdevice(n).FTagKalenderNr = valI(myWrkData2(n, 15), False)
                    ' Field 14 (DX_S2) is the only value parsed with True as the second argument.
                    xdevice(n).ProgFlag = valI(myWrkData2(n, 14), True)
                    xdevice(n).LineNr = valI(myWrkData2(n, 13), False)
                    xdevice(n).DeviceNr = valI(myWrkData2(n, 1), False)
                    xdevice(n).DeviceTyp.Value = str0S(myWrkData2(n, 2), 2)
                    xdevice(n).DeviceSNr.Value = str0S(myWrkData2(n, 3), 8)
                    xdevice(n).LeserNr = myWrkData2(n, 4)
                    xdevice(n).IP_Adresse = myWrkData2(n, 5)
                    xdevice(n).IP_Port = myWrkData2(n, 6)
                    xdevice(n).DeviceDesc = myWrkData2(n, 7)
                    Call String1ToArray(myWrkData2(n, 8), xdevice(n).SP_EreigLogs, 15)
                    Call String1ToArray(myWrkData2(n, 9), xdevice(n).SP_Ereignis, 255)
                    xdevice(n).Max_Transponder = valI(myWrkData2(n, 10), False)
                    xdevice(n).ZE_Buchung = valI(myWrkData2(n, 11), False)
                    xdevice(n).MaxEventDateDb = 0
                    xdevice(n).DeviceMndt = valI(myWrkData2(n, 12), False)
                    If xdevice(n).DeviceTyp.Value = "42" Then
                        devTyp = ""
                        ' On failure the function returns False with TaggedDevices still 0,
                        ' although earlier entries are already filled.
                        If Not Get_DeviceOtherData(xdevice(n).DeviceNr, 300, "DeviceTyp", devTyp, "") Then
                            Exit Function
                        End If
                    Else
                        devTyp = xdevice(n).DeviceTyp.Value
                    End If
                    xdevice(n).DeviceTyp2.Value = devTyp
                    Select Case devTyp
                        Case "04", "05", "06", "07", "08", "09"
                            ' Only a single-row result can set the flag: one row of type "05"
                            ' gives True, while two rows give False.
                            IsHandheld = (nrRowsX = 1)
                        Case "0E", "31", "33", "35"
                            IsHandheld = (nrRowsX = 1)
                        Case "24", "63"
                            IsHandheld = (nrRowsX = 1)
                        Case "0A", "0B"
                            IsModem = (nrRowsX = 1)
                        Case "12", "15", "32", "34", "36", "3C", "3E", "3F"
                            ' A database error here ends the function with False and TaggedDevices
                            ' left at 0.
                            xdevice(n).SPS_ConfigNr = Get_SPS_ConfigNr(devTyp, xdevice(n).DeviceNr, DbError)
                            If DbError Then
                                Erase myWrkData2
                                Exit Function
                            End If
                    End Select
                    xdevice(n).DeviceTypDesc = "ok"
                Next
            End If
            Erase myWrkData2

            ' For example, a list of three numbers of which two exist yields 2.
            TaggedDevices = nrRowsX
            Get_TaggedDevices = True
        End If
    End Function

End Module
