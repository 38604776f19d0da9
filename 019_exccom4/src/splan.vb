'
'***********************************************************************
'
' Schnittstelle mit MS-Excel zum Erzeugen des Schließplanes 
' und Auslesen des Schließplanes
'
'***********************************************************************
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Builds an Excel workbook with a time-zone sheet and a lock-plan grid of master records against
''' devices, and later reads an edited grid back, all through late-bound COM calls. Callers set the
''' label texts and the two counts first, then fill records, devices, rights, zones and weekday
''' names before calling SchliessPlanAnzeigen. Setting a count reallocates and clears its arrays, so
''' counts must come before the entries. SchliessPlanAnzeigen stamps A1 of the plan sheet with the
''' creation time. SchliessPlanHolen finds the sheet by name, requires that stamp to match, and
''' passes the counts, records and rights to the callback object. Failures return False and leave a
''' code and text that are cleared once read.
''' </summary>
<ProgId("splan_NET.splan")> _
Public Class splan


    ''' <summary>
    ''' Excel enumeration values are written out as numbers because Excel is reached only through
    ''' Object references, so its named constants are not available here.
    ''' </summary>
    Private Const xlMaximized As Integer = -4137
    Private Const xlMinimized As Integer = -4140
    Private Const xlNormal As Integer = -4143

    Private Const xlNoRestrictions As Integer = 0
    Private Const xlUnlockedCells As Integer = 1

    Private Const xlNoSelection As Integer = -4142

    Private Const xlVAlignBottom = -4107    'vertikaler Rand unten
    Private Const xlVAlignCenter = -4108    'vertikal mittig
    Private Const xlHAlignCenter = -4108    'horizontal mittig
    Private Const xlHAlignLeft = -4131      'horizontaler Rand links
    Private Const xlHAlignRight = -4152     'horizontaler Rand rechts
    Private Const xlVAlignTop = -4160       'vertikaler Rand oben

    'Fensterattribute für MsgBox API

    Private Const MB_OK = &H0 'Nur den OK-Knopf anzeigen
    Private Const MB_ICONEXCLAMATION = &H30 'Ausrufezeichen einblenden

    ''' <summary>
    ''' The window name is declared as Integer so that passing 0 hands FindWindow a null pointer,
    ''' which matches a window of the given class whatever its title.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As Integer) As Integer
    Private Declare Function MessageBox Lib "user32" Alias "MessageBoxA" (ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Integer) As Integer

    '   Schnittstellen Variablen   

    Private xlApp As Object
    Private xlBook As Object
    Private xlSheet As Object
    ''' <summary>
    ''' Holds each worksheet in turn while SchliessPlanHolen scans every workbook; xlSheet is set
    ''' only when the name and the time stamp both match.
    ''' </summary>
    Private xlSheetX As Object
    Private xlCell As Object
    Private xlRange As Object
    ''' <summary>
    ''' Late-bound target that SchliessPlanHolen fills with counts, records, devices and rights;
    ''' when it is Nothing, reading fails with code 10014.
    ''' </summary>
    Private elsClbk As Object

    ''' <summary>
    ''' Record and device arrays are sized 0 to the count by the count setters and filled at indexes
    ''' 1 to the count; index 0 is never written or read.
    ''' </summary>
    Private xStammName() As String
    Private xDeviceName() As String
    Private xKarteNr() As String
    Private xLeserNr() As String
    Private xStammNr() As Integer
    Private xDeviceNr() As Integer
    ''' <summary>
    ''' Rights matrix indexed (record, device) that holds a zone number per cell; it is allocated
    ''' lazily by SetDeviceRechte, and 0 means no entry, so that grid cell stays empty.
    ''' </summary>
    Private xDeviceRechte(,) As Integer
    Private xSperrFlag() As Boolean

    ''' <summary>
    ''' Zone tables use the zone number itself as index, so slot n describes zone n; slot 0 is never
    ''' read, and a nonzero xZeitzonenNr entry marks a slot as used.
    ''' </summary>
    Private xZeitzonenName(32) As String
    Private xZeitzonenIntv(32) As String
    ''' <summary>
    ''' Weekday headings at indexes 1 to 7, written to the seven day columns of the time-zone sheet.
    ''' </summary>
    Private xTage(7) As String
    Private xZeitzonenNr(32) As Byte

    '   Daten in Schnittstelle einfügen

    Private sSchliessPlanName As String
    Private sZeitzonenPlanName As String
    Private sStammsatzID As String
    Private sKartenNr As String
    Private sGesperrt As String
    Private sGeraeteID As String
    Private sLeserNr As String
    Private sTitel As String
    Private sProtect As String
    Private sZeitzonenNr As String

    '   Rückgabewerte

    Private xSPlanDatumZeit As String

    Private xErrDescription As String                       'Fehlerbeschreibung
    Private xErrNumber As Integer                           'Fehlernummer

    '   Hilfsvariable

    Private xStammNrAnz As Integer
    Private xDeviceNrAnz As Integer

    ''' <summary>
    ''' These flags record whether the record, device and rights arrays are currently allocated, so
    ''' that Erase runs only on allocated arrays and the rights matrix is rebuilt after any count
    ''' change.
    ''' </summary>
    Private ReDimStammDone As Boolean
    Private ReDimDeviceDone As Boolean
    Private RedimRechteDone As Boolean

    Public Sub New()
        MyBase.New()
        Initialize_Class()
    End Sub

    ' -----------------------------------
    ' Eigenschaften und Funktionen A - E
    ' -----------------------------------

    '   StammNr                   [ W  ]

    Public Property StammNrAnz() As Integer
        Get
            StammNrAnz = xStammNrAnz
        End Get
        Set(ByVal Wert As Integer)

            ' A value below 1 frees the record arrays. Any other value reallocates them empty,
            ' because ReDim has no Preserve, so all SetStamm calls must follow this one. Either
            ' way the rights matrix is marked for rebuilding, so it is reallocated at the next
            ' SetDeviceRechte with the current sizes.
            xStammNrAnz = Wert

            If xStammNrAnz < 1 Then
                If ReDimStammDone Then
                    Erase xStammName
                    Erase xKarteNr
                    Erase xStammNr
                    Erase xSperrFlag
                    ReDimStammDone = False
                End If
                If RedimRechteDone Then
                    Erase xDeviceRechte
                    RedimRechteDone = False
                End If
            Else
                ReDim xStammName(xStammNrAnz)
                ReDim xKarteNr(xStammNrAnz)
                ReDim xStammNr(xStammNrAnz)
                ReDim xSperrFlag(xStammNrAnz)
                ReDimStammDone = True
                RedimRechteDone = False
            End If

        End Set
    End Property

    '   DeviceNr                   [ W  ]

    Public Property DeviceNrAnz() As Integer
        Get
            DeviceNrAnz = xDeviceNrAnz
        End Get
        Set(ByVal Wert As Integer)

            ' Same rules as StammNrAnz, applied to the device arrays. A change here also discards
            ' any rights set earlier, because the matrix is rebuilt on the next SetDeviceRechte.
            xDeviceNrAnz = Wert

            If xDeviceNrAnz < 1 Then
                If ReDimDeviceDone Then
                    Erase xDeviceName
                    Erase xLeserNr
                    Erase xDeviceNr
                    ReDimDeviceDone = False
                End If
                If RedimRechteDone Then
                    Erase xDeviceRechte
                    RedimRechteDone = False
                End If
            Else
                ReDim xDeviceName(xDeviceNrAnz)
                ReDim xLeserNr(xDeviceNrAnz)
                ReDim xDeviceNr(xDeviceNrAnz)
                ReDimDeviceDone = True
                RedimRechteDone = False
            End If

        End Set
    End Property

    '   SchliessPlanName           [ W  ]

    WriteOnly Property SchliessPlanName() As String
        Set(ByVal Wert As String)
            sSchliessPlanName = Wert
        End Set
    End Property

    '   ZeitzonenPlanName          [ W  ]

    WriteOnly Property ZeitzonenPlanName() As String
        Set(ByVal Wert As String)
            sZeitzonenPlanName = Wert
        End Set
    End Property

    '   StammsatzID                [ W  ]

    WriteOnly Property StammsatzID() As String
        Set(ByVal Wert As String)
            sStammsatzID = Wert
        End Set
    End Property

    '   KartenNr                   [ W  ]

    WriteOnly Property KartenNr() As String
        Set(ByVal Wert As String)
            sKartenNr = Wert
        End Set
    End Property

    '   Gesperrt                   [ W  ]

    WriteOnly Property Gesperrt() As String
        Set(ByVal Wert As String)
            sGesperrt = Wert
        End Set
    End Property

    '   GeraeteID                  [ W  ]

    WriteOnly Property GeraeteID() As String
        Set(ByVal Wert As String)
            sGeraeteID = Wert
        End Set
    End Property

    ' -----------------------------------
    ' Eigenschaften und Funktionen F - L
    ' -----------------------------------

    '   LeserNr                    [ W  ]

    WriteOnly Property LeserNr() As String
        Set(ByVal Wert As String)
            sLeserNr = Wert
        End Set
    End Property

    ' -----------------------------------
    ' Eigenschaften und Funktionen N - R
    ' -----------------------------------

    '   Titel                      [ W  ]

    WriteOnly Property Titel() As String
        Set(ByVal Wert As String)
            sTitel = Wert
        End Set
    End Property

    '   Protect                    [ W ]

    WriteOnly Property Protect() As String
        Set(ByVal Wert As String)
            sProtect = Wert
        End Set
    End Property

    ' --------------------------------------------------------------
    ' Eigenschaften und Funktionen S - Z -- Schnittstelle --
    ' --------------------------------------------------------------

    '   ZeitzonenNr             [ W  ]

    WriteOnly Property ZeitzonenNr() As String
        Set(ByVal Wert As String)
            sZeitzonenNr = Wert
        End Set
    End Property

    '   SPlanDatumZeit          [  R ]

    ReadOnly Property SPlanDatumZeit() As String
        Get
            SPlanDatumZeit = xSPlanDatumZeit
        End Get
    End Property

    ' --------------------------------------------------------------
    ' Eigenschaften und Funktionen A - Z -- Allg. Informationen --
    ' --------------------------------------------------------------

    '   ErrDescription                 [  R ]

    ReadOnly Property ErrDescription() As String
        Get
            ' The description is handed out once: reading it clears it, so a second read returns
            ' an empty string until the next error.
            ErrDescription = xErrDescription
            xErrDescription = ""
        End Get
    End Property

    '   ErrNumber                      [  R ]

    ReadOnly Property ErrNumber() As Integer
        Get
            ' Reading the number resets it to 0, so callers should read it once and keep the
            ' value.
            ErrNumber = xErrNumber
            xErrNumber = 0
        End Get
    End Property

    ' --------------------------------------------------------------
    ' Eigenschaften und Funktionen A - Z --  Threads --
    ' --------------------------------------------------------------

    Public Sub SetCallBackObject(ByVal CallBackObject As Object)
        ' Funktion zum Setzen des CallBack-Objekts
        elsClbk = CallBackObject
    End Sub


    '   SetStamm                      [   ]

    Public Sub SetStamm(ByVal Index As Integer, _
                        ByVal SperrFlag As Boolean, _
                        ByVal StammNr As Integer, _
                        ByVal Karte As String, ByVal xName As String)

        ' Parameterwerte in Array stellen
        ' --------------------------------

        xSperrFlag(Index) = SperrFlag
        ' Index must lie in 1 to StammNrAnz, the range the sheet-building loops read. Any index
        ' outside 0 to StammNrAnz raises, as does a call made before the count was set.
        xStammNr(Index) = StammNr
        xKarteNr(Index) = Karte
        xStammName(Index) = xName

    End Sub

    '   GetStammNr                    [   ]

    Public Function GetStammNr(ByVal Index As Integer) As Integer

        ' Parameterwerte aus dem Array holen
        ' ----------------------------------

        GetStammNr = xStammNr(Index)

    End Function

    '   SetDevice                     [   ]

    Public Sub SetDevice(ByVal Index As Integer, _
                         ByVal DeviceNr As Integer, _
                         ByVal Leser As String, ByVal xName As String)

        ' Parameterwerte in Array stellen
        ' --------------------------------

        xDeviceNr(Index) = DeviceNr
        ' Index must lie in 1 to DeviceNrAnz, for the same reason as in SetStamm.
        xLeserNr(Index) = Leser
        xDeviceName(Index) = xName

    End Sub

    '   GetDeviceNr                   [   ]

    Public Function GetDeviceNr(ByVal Index As Integer) As Integer

        ' Parameterwerte aus dem Array holen
        ' ----------------------------------

        GetDeviceNr = xDeviceNr(Index)

    End Function

    '   SetDeviceRechte               [   ]

    Public Sub SetDeviceRechte(ByVal StammIndex As Integer, ByVal DeviceIndex As Integer, _
                               ByVal ZZone As Byte)

        ' Parameterwerte in Array stellen
        ' --------------------------------

        If Not (xStammNrAnz < 1 Or xDeviceNrAnz < 1) Then

            ' The first call after a count change allocates a (StammNrAnz+1) by (DeviceNrAnz+1)
            ' matrix. For example, counts 10 and 5 give indexes 0..10 by 0..5. Calls are ignored
            ' without error while either count is below 1.
            If Not RedimRechteDone Then
                ReDim xDeviceRechte(xStammNrAnz, xDeviceNrAnz)
                RedimRechteDone = True
            End If

            xDeviceRechte(StammIndex, DeviceIndex) = ZZone

        End If

    End Sub

    '   EraseZeitzonen                [   ]

    Public Sub EraseZeitzonen()

        ' Array löschen
        ' -------------

        Erase xZeitzonenName
        ' Erasing and then redimensioning gives fresh empty tables of 33 slots (0 to 32), so no
        ' zone stays marked as used.
        Erase xZeitzonenNr
        Erase xZeitzonenIntv

        ReDim xZeitzonenName(32)
        ReDim xZeitzonenNr(32)
        ReDim xZeitzonenIntv(32)

    End Sub


    '   SetZeitzone                   [   ]

    Public Sub SetZeitzone(ByVal ZeitzonenNr As Byte, ByVal xName As String, ByVal intv As String)

        ' Parameterwerte in Array stellen
        ' --------------------------------

        xZeitzonenNr(ZeitzonenNr) = ZeitzonenNr
        ' Zone numbers above 32 raise an index error. Zone 0 stores 0 and therefore never counts
        ' as used.
        xZeitzonenName(ZeitzonenNr) = xName
        xZeitzonenIntv(ZeitzonenNr) = intv

    End Sub

    '   SetTage                   [   ]

    Public Sub SetTage(ByVal t1 As String, ByVal t2 As String, ByVal t3 As String, _
                       ByVal t4 As String, ByVal t5 As String, ByVal t6 As String, _
                       ByVal t7 As String)

        ' Parameterwerte in Array stellen
        ' --------------------------------

        xTage(1) = t1
        xTage(2) = t2
        xTage(3) = t3
        xTage(4) = t4
        xTage(5) = t5
        xTage(6) = t6
        xTage(7) = t7

    End Sub

    '---------------------------------------------------------------------
    ' interne Funktionen und Subs


    Private Sub Initialize_Class()

        ' Initialisierung der Klasse
        ' --------------------------

    End Sub

    '   Beendigung                 [  B  ]

    Private Sub Terminate_Class()

        ' Beendigung der Klasse
        ' ---------------------

    End Sub

    '   CloseWorkbooks             [  B  ]

    Private Function CloseWorkbooks() As Boolean

        ' Beendigung aller Arbeitsmappen
        ' ------------------------------

        On Error GoTo ErrNo1

        ' Closing all workbooks at once can raise, for example when a save prompt is cancelled.
        ' The error path only records code 10001 and returns to the count check.
        xlApp.Workbooks.Close()

ErrNo0:
        ' Success means that no workbook is left open, so a workbook that stayed open makes the
        ' function return False whatever the cause.
        CloseWorkbooks = (xlApp.Workbooks.Count = 0)

        Exit Function
ErrNo1:
        xErrNumber = 10001
        xErrDescription = "<User defined error>"

        Resume ErrNo0

    End Function

    '   SchliessPlanAnzeigen          [   ]

    Public Function SchliessPlanAnzeigen( _
                            ByVal DoProtect As Boolean, _
                            ByVal UnlockNotOk As Boolean, _
                            ByVal DisplayStammInRows As Boolean _
                                  ) As Boolean

        ' Variablen
        ' ---------

        Dim xGotOK As Boolean

        Dim xSPZRangeO As String
        Dim xSPZRangeU As String

        Dim xFrmHnd As Integer

        Dim XDeviceNrPos As Integer
        Dim XStammNrPos As Integer

        Dim xzRows, xsCols As Integer

        Dim r, c, i, j, k, z As Integer

        Dim t As String

        Dim o As Boolean

        Dim xPOfs, xDOfs As Integer

        Dim xAktOpen As Boolean

        On Error GoTo ErrNo1

        ' A window of class XLMAIN shows that Excel is already running. In that case the running
        ' instance is reused and its open workbooks are closed first; otherwise a new instance is
        ' created.
        xFrmHnd = FindWindow("XLMAIN", 0)
        xAktOpen = xFrmHnd <> 0


        ' More than 250 master records force the row layout even when columns were requested, so
        ' records are never spread over that many columns.
        If Not DisplayStammInRows Then DisplayStammInRows = (xStammNrAnz > 250)


        ' These values are at least 1, so formatting ranges built from them have a valid end cell
        ' even when a count is 0.
        If xDeviceNrAnz < 1 Then XDeviceNrPos = 1 Else XDeviceNrPos = xDeviceNrAnz
        If xStammNrAnz < 1 Then XStammNrPos = 1 Else XStammNrPos = xStammNrAnz


        If xAktOpen Then

            xlApp = GetObject(, "Excel.Application")

            '   Ist geöffnete Kopie saubelassen? -------------
            ' ------------------------------------------------

            For i = 1 To xlApp.Workbooks.Count

                ' o ends True as soon as any open workbook has unsaved changes. Excel is then made
                ' visible before the close, so any save prompt from CloseWorkbooks can be seen and
                ' answered.
                o = Not CBool(xlApp.Workbooks(i).Saved)

                If o Then Exit For

            Next

            If o Then

                If xlApp.WindowState = xlMinimized Then
                    xlApp.WindowState = xlNormal
                End If
                xlApp.Visible = True

            End If
            '-----------------------------------------------

            If Not CloseWorkbooks() Then

                ' Closing was refused, so the running Excel is minimised and left as it is, and
                ' the function returns False.
                xlApp.WindowState = xlMinimized

                GoTo ErrNo2

            End If

            xlApp.Visible = False
            ' Only this reuse path sets xGotOK, which makes the cleanup show Excel again if a
            ' later failure leaves it hidden.
            xGotOK = True

        Else

            ' An empty server name means a local Excel instance; a new instance starts hidden.
            xlApp = CreateObject("Excel.Application", "")

        End If

        xlBook = xlApp.Workbooks.Add

        ' The workbook needs at least two sheets: sheet 1 gets the time-zone plan and sheet 2 the
        ' lock plan.
        While xlBook.Worksheets.Count < 2

            xlSheet = xlBook.Worksheets.Add

        End While

        xlSheet = xlBook.Worksheets(1)

        xlBook.Worksheets(2).Activate

        ' Changes go through the style of cell A1, so the font and borders set here apply to every
        ' cell that uses that style, not only A1.
        xlCell = xlSheet.Cells(1, 1)

        With xlCell.Style.Font

            .Name = "Arial"
            .Size = 8

        End With

        With xlCell.Style.Borders(1)

            .LineStyle = 1
            .Color = 8421631

        End With

        With xlCell.Style.Borders(3)

            .LineStyle = 1
            .Color = 8421631

        End With

        xlSheet.Name = sZeitzonenPlanName

        '- Anzahl Zeitzonen ermitteln -----------------------

        xzRows = 0

        ' xzRows counts the used zone slots 1 to 32 and is held at a minimum of 1 so that the row
        ' ranges below stay valid. For example, zones 2, 5 and 9 give 3 data rows, in rows 2 to 4.
        For i = 1 To 32

            If xZeitzonenNr(i) > 0 Then xzRows = xzRows + 1

        Next

        If xzRows < 1 Then xzRows = 1
        '-----------------------------------------------

        xsCols = 1

        xPOfs = 2

        r = 1
        c = 1

        With xlSheet.Cells(r, c)

            .Columnwidth = 14
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            .Value = sZeitzonenNr

        End With


        r = 1
        c = 2

        With xlSheet.Cells(r, c)

            .Columnwidth = 30
            .HorizontalAlignment = xlHAlignCenter
            .VerticalAlignment = xlVAlignCenter
            .Interior.Color = QBColor(12)
            .Font.Color = QBColor(15)
            .Font.Size = 14
            .WrapText = True
            .Value = sTitel

        End With

        r = 1
        ' With xPOfs = 2 the seven day columns are 3 to 9, C to I, and the weekday names go into
        ' row 1 above them.
        xSPZRangeO = xlSheet.Cells(r, 1 + xPOfs).Address

        xSPZRangeU = xlSheet.Cells(r, 7 + xPOfs).Address

        xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

        With xlRange

            .Columnwidth = 11
            .WrapText = True

        End With

        For j = 1 To 7

            xlSheet.Cells(r, j + xPOfs).Value = xTage(j)

        Next

        c = 1

        xSPZRangeO = xlSheet.Cells(1 + xsCols, c).Address

        xSPZRangeU = xlSheet.Cells(xzRows + xsCols, c).Address

        xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

        With xlRange

            .RowHeight = 36
            .VerticalAlignment = xlVAlignTop

        End With

        r = 1

        For i = 1 To 32

            If xZeitzonenNr(i) > 0 Then

                ' Used zones are written in ascending number order with no gaps, so data row r + 1
                ' holds the r-th used zone, whatever its number.
                xlSheet.Cells(r + xsCols, c).Value = CStr(xZeitzonenNr(i))

                r = r + 1

            End If

        Next

        c = 2

        xSPZRangeO = xlSheet.Cells(1 + xsCols, c).Address

        xSPZRangeU = xlSheet.Cells(xzRows + xsCols, c).Address

        xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

        With xlRange

            .Interior.Color = 12648447
            .VerticalAlignment = xlVAlignTop
            .WrapText = True

        End With


        r = 1

        For i = 1 To 32

            If xZeitzonenNr(i) > 0 Then

                xlSheet.Cells(r + xsCols, c).Value = xZeitzonenName(i)
                r = r + 1

            End If

        Next

        c = 3

        xSPZRangeO = xlSheet.Cells(1 + xsCols, c).Address

        xSPZRangeU = xlSheet.Cells(xzRows + xsCols, 7 + xPOfs).Address

        xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

        With xlRange

            .VerticalAlignment = xlVAlignTop
            .WrapText = True

        End With

        r = 1

        For i = 1 To 32

            If xZeitzonenNr(i) > 0 Then

                ' Row r is still advanced for a zone with no interval text, so number, name and
                ' interval rows stay aligned.
                If Not xZeitzonenIntv(i) = "" Then

                    ' z runs on across all seven days, so each day takes the next 24 characters,
                    ' twelve 2-character pieces, and a full week needs 168 characters.
                    z = 1

                    For j = 1 To 7

                        t = ""

                        For k = 1 To 12

                            t = t & Mid(xZeitzonenIntv(i), z, 2)
                            z = z + 2

                            ' Separators turn the twelve pieces into three time ranges. For
                            ' example, "080012001300170000000000" becomes "08:00-12:00,
                            ' 13:00-17:00, 00:00-00:00". Past the end of the text Mid returns
                            ' empty pieces, but the separators are still added.
                            Select Case k
                                Case 1, 3, 5, 7, 9, 11
                                    t = t & ":"
                                Case 2, 6, 10
                                    t = t & "-"
                                Case 4, 8
                                    t = t & ", "
                            End Select

                        Next

                        xlSheet.Cells(r + xsCols, j + xPOfs).Value = t

                    Next

                End If

                r = r + 1

            End If

        Next

        xlSheet.Activate

        '-------------------------------------------

        If DoProtect Then

            ' Selection stays unrestricted under protection, and the sheet is locked with the
            ' password set through Protect.
            xlSheet.EnableSelection = xlNoRestrictions
            xlSheet.Protect(sProtect)

        End If

        '-------------------------------------------

        '    ** Schließpläne - Planwerte

        xlSheet = xlBook.Worksheets(2)

        xlSheet.Name = sSchliessPlanName

        ' xPOfs is always the row offset and xDOfs the column offset of the data grid. In the row
        ' layout, records start in row 4 and devices in column E. In the column layout, devices
        ' start in row 5 and records in column D.
        If DisplayStammInRows Then
            xPOfs = 3
            xDOfs = 4
        Else
            xPOfs = 4
            xDOfs = 3
        End If

        '-------------------------------------------

        r = 1
        c = 1


        With xlSheet.Cells(r, c)

            ' Now is turned into a string in the current culture. The leading apostrophe at 816
            ' keeps Excel from reading it as a date, so A1 keeps exactly the text that
            ' SPlanDatumZeit returns and that SchliessPlanHolen compares.
            xSPlanDatumZeit = Now()
            .Columnwidth = 10
            .WrapText = True
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .Value = "'" & xSPlanDatumZeit

        End With

        r = 1
        c = 2


        With xlSheet.Cells(r, c)

            ' Count cells mark the layout for SchliessPlanHolen: C1 and A2 hold the device and
            ' record counts in the row layout, and B1 and A3 hold the record and device counts in
            ' the column layout.
            If DisplayStammInRows Then
                .Columnwidth = 10
            Else
                .Columnwidth = 8
                .Value = CStr(xStammNrAnz)
            End If

        End With

        If DisplayStammInRows Then

            r = 1
            c = 3

            With xlSheet.Cells(r, c)

                .Value = CStr(xDeviceNrAnz)

            End With

        End If

        r = 1
        ' CInt(True) is -1, so Math.Abs gives 1. The label column is therefore D in the row layout
        ' and C in the column layout.
        c = 3 + Math.Abs(CInt(DisplayStammInRows))

        With xlSheet.Cells(r, c)

            .Columnwidth = 30
            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True

            If DisplayStammInRows Then
                .Value = sGeraeteID
            Else
                .Value = sStammsatzID
            End If
        End With


        If DisplayStammInRows Then
            r = 2
            c = 1

            With xlSheet.Cells(r, c)

                .Value = CStr(xStammNrAnz)

            End With
        Else
            r = 3
            c = 1

            With xlSheet.Cells(r, c)

                .Value = CStr(xDeviceNrAnz)

            End With
        End If


        r = 2
        c = 3 + Math.Abs(CInt(DisplayStammInRows))

        With xlSheet.Cells(r, c)

            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True

            If DisplayStammInRows Then
                .Value = sLeserNr
            Else
                .Value = sKartenNr
            End If
        End With


        '- Kopfzeile ------------------------------------------------

        r = 3
        c = 3


        With xlSheet.Cells(r, c)

            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True
            If DisplayStammInRows Then
                .Columnwidth = 3
                .Orientation = 90
            End If
            .Value = sGesperrt

        End With


        ' This works the same way: row 3 in the row layout and row 4 in the column layout, the
        ' header row just above the first data row.
        r = 4 - Math.Abs(CInt(DisplayStammInRows))
        c = 1

        With xlSheet.Cells(r, c)

            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True

            If DisplayStammInRows Then
                .Value = sStammsatzID
            Else
                .Value = sGeraeteID
            End If
        End With

        r = 4 - Math.Abs(CInt(DisplayStammInRows))
        c = 2

        With xlSheet.Cells(r, c)

            .HorizontalAlignment = xlHAlignRight
            .VerticalAlignment = xlVAlignBottom
            .WrapText = True

            If DisplayStammInRows Then
                .Value = sKartenNr
            Else
                .Value = sLeserNr
            End If
        End With

        r = 4 - Math.Abs(CInt(DisplayStammInRows))
        c = 3 + Math.Abs(CInt(DisplayStammInRows))

        With xlSheet.Cells(r, c)

            .HorizontalAlignment = xlHAlignCenter
            .VerticalAlignment = xlVAlignCenter
            .Interior.Color = QBColor(12)
            .Font.Color = QBColor(15)
            .Font.Size = 14
            .WrapText = True
            .Value = sTitel

        End With

        ' ------------------------------------------------
        ' - - Stammsatz-Nummern schreiben
        ' ------------------------------------------------
        If DisplayStammInRows Then

            '- Spaltenindex festlegen ----
            c = 1
            ' ------------------------------------------------

            For r = 1 To xStammNrAnz

                ' Record n goes to row n + 3 in column A. In the column layout it goes to column n
                ' + 3 in row 1, so record 1 is in D1.
                xlSheet.Cells(r + xPOfs, c).Value = CStr(xStammNr(r))

            Next

        Else

            '- Zeilenindex festlegen ----
            r = 1
            ' ------------------------------------------------
            xSPZRangeO = xlSheet.Cells(r, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, XStammNrPos + xDOfs).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Columnwidth = 3
            xlRange.Orientation = 90

            For c = 1 To xStammNrAnz

                xlSheet.Cells(r, c + xDOfs).Value = CStr(xStammNr(c))

            Next

        End If

        ' -- - - - - - - - - - - - - - - - - - - - - - - - -
        ' - - Kartennummern schreiben
        ' -------------------------------------------------
        If DisplayStammInRows Then

            '- Spaltenindex festlegen -----
            c = 2
            ' -------------------------------------------------

            For r = 1 To xStammNrAnz

                xlSheet.Cells(r + xPOfs, c).Value = xKarteNr(r)

            Next

        Else

            '- Zeilenindex festlegen -----
            r = 2
            ' -------------------------------------------------
            xSPZRangeO = xlSheet.Cells(r, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, XStammNrPos + xDOfs).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Orientation = 90

            For c = 1 To xStammNrAnz

                xlSheet.Cells(r, c + xDOfs).Value = xKarteNr(c)

            Next

        End If


        ' -- - - - - - - - - - - - - - - - - - - - - - - - -
        ' - - Sperrflag ( X ) schreiben
        ' -------------------------------------------------
        If DisplayStammInRows Then

            '- Spaltenindex festlegen -----
            c = 3
            ' -------------------------------------------------
            xSPZRangeO = xlSheet.Cells(1 + xPOfs, c).Address
            ' Only flagged records get the filled background and an "x". Bold and the font colour
            ' are set on the whole range beforehand.
            xSPZRangeU = xlSheet.Cells(XStammNrPos + xPOfs, c).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.HorizontalAlignment = xlHAlignCenter
            xlRange.Font.Bold = True
            xlRange.Font.Color = QBColor(15)

            For r = 1 To xStammNrAnz

                If xSperrFlag(r) Then

                    xlSheet.Cells(r + xPOfs, c).Interior.Color = QBColor(12)
                    xlSheet.Cells(r + xPOfs, c).Value = "x"

                End If

            Next

        Else

            '- Zeilenindex festlegen -----
            r = 3
            ' -------------------------------------------------
            xSPZRangeO = xlSheet.Cells(r, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, XStammNrPos + xDOfs).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.HorizontalAlignment = xlHAlignCenter
            xlRange.Font.Bold = True
            xlRange.Font.Color = QBColor(15)

            For c = 1 To xStammNrAnz

                If xSperrFlag(c) Then

                    xlSheet.Cells(r, c + xDOfs).Interior.Color = QBColor(12)
                    xlSheet.Cells(r, c + xDOfs).Value = "x"

                End If

            Next

        End If

        ' -------------------------------------------------
        ' - - Stammsatz-Namen schreiben
        ' -------------------------------------------------
        If DisplayStammInRows Then

            '- Spaltenindex festlegen ----
            c = 4
            ' -------------------------------------------------
            xSPZRangeO = xlSheet.Cells(1 + xPOfs, c).Address
            xSPZRangeU = xlSheet.Cells(XStammNrPos + xPOfs, c).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Interior.Color = 12648447

            For r = 1 To xStammNrAnz

                xlSheet.Cells(r + xPOfs, c).Value = xStammName(r)

            Next

        Else

            '- Zeilenindex festlegen ----
            r = 4
            ' -------------------------------------------------
            xSPZRangeO = xlSheet.Cells(r, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, XStammNrPos + xDOfs).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Interior.Color = 12648447
            xlRange.VerticalAlignment = xlVAlignBottom
            xlRange.Orientation = 90

            For c = 1 To xStammNrAnz

                xlSheet.Cells(r, c + xDOfs).Value = xStammName(c)

            Next

        End If

        ' -- - - - - - - - - - - - - - - - - - - - - - - - -
        ' - - Geräte-Nummern schreiben
        ' -------------------------------------------------
        If DisplayStammInRows Then

            '- Zeilenindex festlegen ----
            r = 1
            ' ------------------------------------------------
            xSPZRangeO = xlSheet.Cells(r, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, XDeviceNrPos + xDOfs).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Columnwidth = 3
            xlRange.Orientation = 90

            For c = 1 To xDeviceNrAnz

                xlSheet.Cells(r, c + xDOfs).Value = CStr(xDeviceNr(c))

            Next

        Else

            '- Spaltenindex festlegen ----
            c = 1
            ' ------------------------------------------------

            For r = 1 To xDeviceNrAnz

                xlSheet.Cells(r + xPOfs, c).Value = CStr(xDeviceNr(r))

            Next

        End If

        ' -- - - - - - - - - - - - - - - - - - - - - - - - -
        ' - - Leser-Nummern schreiben
        ' -------------------------------------------------
        If DisplayStammInRows Then

            '- Zeilenindex festlegen ----
            r = 2
            ' ------------------------------------------------
            xSPZRangeO = xlSheet.Cells(r, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, XDeviceNrPos + xDOfs).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Orientation = 90

            For c = 1 To xDeviceNrAnz

                xlSheet.Cells(r, c + xDOfs).Value = xLeserNr(c)

            Next

        Else

            '- Spaltenindex festlegen ----
            c = 2
            ' ------------------------------------------------

            For r = 1 To xDeviceNrAnz

                xlSheet.Cells(r + xPOfs, c).Value = xLeserNr(r)

            Next

        End If

        ' -- - - - - - - - - - - - - - - - - - - - - - - - -
        ' - - Geräte-Namen schreiben
        ' -------------------------------------------------
        If DisplayStammInRows Then

            '- Zeilenindex festlegen ----
            r = 3
            ' ------------------------------------------------
            xSPZRangeO = xlSheet.Cells(r, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, XDeviceNrPos + xDOfs).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Orientation = 90
            xlRange.VerticalAlignment = xlVAlignBottom
            xlRange.Interior.Color = 12648447

            For c = 1 To xDeviceNrAnz

                xlSheet.Cells(r, c + xDOfs).Value = xDeviceName(c)

            Next

        Else

            '- Spaltenindex festlegen ----
            c = 3
            ' ------------------------------------------------
            xSPZRangeO = xlSheet.Cells(1 + xPOfs, c).Address
            xSPZRangeU = xlSheet.Cells(XDeviceNrPos + xPOfs, c).Address
            xlRange = xlSheet.Range(xSPZRangeO, xSPZRangeU)

            xlRange.Interior.Color = 12648447

            For r = 1 To xDeviceNrAnz

                xlSheet.Cells(r + xPOfs, c).Value = xDeviceName(r)

            Next

        End If

        ' - -  Rechte - Beginn  - - - - - - - - - - - - - - - - -

        If Not RedimRechteDone Then SetDeviceRechte(1, 1, 0)

        xlSheet.Activate()
        ' Freezing panes at the first data cell keeps the header rows and label columns above and
        ' to the left of it in view while scrolling.
        xlSheet.Cells(1 + xPOfs, 1 + xDOfs).Activate()
        xlApp.ActiveWindow.FreezePanes = True

        If xlApp.WindowState = xlMinimized Then
            xlApp.WindowState = xlNormal
        End If
        xlApp.Visible = True
        xGotOK = False

        ' Pending window messages are processed before and after an Alt keystroke is sent to the
        ' foreground window. After protection, an Escape keystroke is sent the same way.
        System.Windows.Forms.Application.DoEvents()
        SendKeys.SendWait("%")
        System.Windows.Forms.Application.DoEvents()

        '--------------------------------------------------------

        If DisplayStammInRows Then

            ' Rows are filled from the last record to the first, and the first data cell of each
            ' row is activated before its values are written. Only rights above 0 are written, so
            ' zero rights stay as empty cells.
            For r = xStammNrAnz To 1 Step -1

                xlSheet.Cells(r + xPOfs, 1 + xDOfs).Activate()

                For c = 1 To xDeviceNrAnz

                    If xDeviceRechte(r, c) > 0 Then

                        xlSheet.Cells(r + xPOfs, c + xDOfs).Value = xDeviceRechte(r, c)

                    End If
                Next
            Next
        Else

            ' In the column layout the matrix is still read as (record, device), with the record
            ' index taken from the column loop and the device index from the row loop.
            For c = xStammNrAnz To 1 Step -1

                xlSheet.Cells(1 + xPOfs, c + xDOfs).Activate()

                For r = 1 To xDeviceNrAnz

                    If xDeviceRechte(c, r) > 0 Then

                        xlSheet.Cells(r + xPOfs, c + xDOfs).Value = xDeviceRechte(c, r)

                    End If
                Next
            Next
        End If

        '--------------------------------------------------------

        If DisplayStammInRows Then

            ' Bottom-right corner of the data grid. For example, 10 records and 5 devices in the
            ' row layout give row 13 and column 9, so the grid is E4:I13.
            r = XStammNrPos + xPOfs
            c = XDeviceNrPos + xDOfs

        Else

            r = XDeviceNrPos + xPOfs
            c = XStammNrPos + xDOfs

        End If

        ' - -  Rechte - Ende        - - -  - - - - - - - - - - - - - - - - - - - - - - - - - - - -

        If xDeviceNrAnz > 0 And xStammNrAnz > 0 Then

            xSPZRangeO = xlSheet.Cells(1 + xPOfs, 1 + xDOfs).Address
            xSPZRangeU = xlSheet.Cells(r, c).Address

            With xlSheet.Range(xSPZRangeO, xSPZRangeU)

                ' With UnlockNotOk False the grid cells are unlocked, so users can still edit
                ' rights after the sheet is protected while the headers stay locked.
                .Locked = UnlockNotOk
                .HorizontalAlignment = xlHAlignCenter

            End With

        End If

        If DoProtect Then

            xlSheet.EnableSelection = xlNoRestrictions
            xlSheet.Protect(sProtect)
            ' Protecting the workbook as well, with the same password, blocks changes to its
            ' structure.
            xlBook.Protect(sProtect)

        End If

        ' Marking the book as saved lets Excel close it later without asking to save the freshly
        ' built plan.
        xlBook.Saved = True
        System.Windows.Forms.Application.DoEvents()
        SendKeys.SendWait("{ESC}")
        System.Windows.Forms.Application.DoEvents()

        SchliessPlanAnzeigen = True

' Both success and failure end here; with On Error Resume Next every cleanup step runs even if one
' of them fails.
ErrNo2:
        On Error Resume Next

        ' Only the path that reuses a running instance hides Excel, so only then is it shown again
        ' here. A running Excel is never closed; only the references are dropped. A newly created
        ' instance that is still hidden after a failure is closed.
        If xGotOK Then

            If Not xlApp.Visible Then xlApp.Visible = True

        End If

        If Not xAktOpen And Not SchliessPlanAnzeigen Then

            If Not xlApp Is Nothing Then

                If Not CBool(xlApp.Visible) Then

                    xlApp.DisplayAlerts = False
                    xlApp.Quit()

                End If

            End If

        End If

        ' Only the module-level references are released here. The workbook stays open in Excel for
        ' the user.
        If Not xlRange Is Nothing Then xlRange = Nothing
        If Not xlCell Is Nothing Then xlCell = Nothing
        If Not xlSheet Is Nothing Then xlSheet = Nothing
        If Not xlBook Is Nothing Then xlBook = Nothing
        If Not xlApp Is Nothing Then xlApp = Nothing

        Exit Function
ErrNo1:
        xErrNumber = Err.Number

        xErrDescription = Err.Description

        ' After a runtime error the result stays False, and a visible Excel is minimised before
        ' the shared cleanup runs.
        If (Not xlApp Is Nothing) AndAlso (CBool(xlApp.Visible)) Then

            xlApp.WindowState = xlMinimized

        End If

        Resume ErrNo2

    End Function

    '   SchliessPlanHolen             [   ]

    Public Function SchliessPlanHolen( _
                            ByVal DateTime As String, _
                            ByVal zeErrMsg As String, _
                            ByVal appID As String, _
                            ByVal gMax As Integer, ByVal pMax As Integer _
                                       ) As Boolean

        ' Variablen
        ' ---------

        Dim xGotOK As Boolean
        Dim xSPZRowsOld As Boolean

        Dim xWertC1, xWertA2 As Object
        Dim xZellWert As Object
        Dim xFrmHnd As Integer

        Dim xDeviceAnz, xStammAnz As Integer
        Dim xPOfs, xDOfs As Integer

        Dim zl, sp, r, c, tr, tcc As Integer

        Dim xtagc As String
        Dim xtagi As Integer

        Dim xZZoneOK As Boolean

        Dim xAktOpen As Boolean

        On Error GoTo ErrNo1

        ' Reading needs an Excel that is already running and shows a window of class XLMAIN; that
        ' handle also becomes the owner of the zone-error message box.
        xFrmHnd = FindWindow("XLMAIN", 0)

        xAktOpen = xFrmHnd <> 0

        If Not xAktOpen Then
            xErrNumber = 10011
            xErrDescription = "<User defined error>"
            GoTo ErrNo2

        End If

        xlApp = GetObject(, "Excel.Application")

        ' - - Aktive SP-Tabelle finden
        ' ---------------------------
        For tr = 1 To xlApp.Workbooks.Count

            xlBook = xlApp.Workbooks(tr)

            For tcc = 1 To xlBook.Worksheets.Count

                xlSheetX = xlBook.Worksheets(tcc)

                ' Every sheet of every open workbook is checked by name. A second sheet with the
                ' plan name fails with 10009. The first such sheet must carry the expected stamp
                ' in A1, or the search stops at once with 10010 and the stamp found as
                ' description.
                If xlSheetX.Name = sSchliessPlanName Then

                    If xGotOK Then


                        xErrNumber = 10009
                        xErrDescription = "<User defined error>"

                        GoTo ErrNo2

                    Else

                        If xlSheetX.Cells(1, 1).Value = DateTime Then

                            xlSheet = xlSheetX
                            xGotOK = True

                        Else

                            xErrNumber = 10010
                            xErrDescription = xlSheetX.Cells(1, 1).Value
                            GoTo ErrNo2

                        End If

                    End If

                End If

            Next

        Next


        If Not xGotOK Then
            xErrNumber = 10012
            xErrDescription = "<User defined error>"
            GoTo ErrNo2
        End If

        ' Reads the count cells of the row layout first. Val turns an empty or text cell into 0,
        ' which sends the search on to the column-layout cells A3 and B1.
        xWertC1 = xlSheet.Range("C1").Value
        xWertA2 = xlSheet.Range("A2").Value

        If ((CStr(xWertC1) = "0") Or (CStr(xWertA2) = "0")) Then

            xErrNumber = 10020
            xErrDescription = "<User defined error>"
            GoTo ErrNo2

        End If


        ' - - Anzahl Geräte ermitteln
        ' --------------------------

        xDeviceAnz = CInt(Val(xWertC1))
        xStammAnz = CInt(Val(xWertA2))

        If xDeviceAnz = 0 Or xStammAnz = 0 Then

            xWertC1 = xlSheet.Range("A3").Value
            xWertA2 = xlSheet.Range("B1").Value

            If ((CStr(xWertC1) = "0") Or (CStr(xWertA2) = "0")) Then
                xErrNumber = 10020
                xErrDescription = "<User defined error>"
                GoTo ErrNo2
            End If

            xDeviceAnz = CInt(Val(xWertC1))
            xStammAnz = CInt(Val(xWertA2))

            If xDeviceAnz = 0 Or xStammAnz = 0 Then
                xErrNumber = 10013
                xErrDescription = "<User defined error>"
                GoTo ErrNo2
            End If

            xPOfs = 4
            xDOfs = 3

        Else

            ' xSPZRowsOld marks the layout with records in rows and devices in columns, and the
            ' offsets match those used by SchliessPlanAnzeigen for that layout.
            xSPZRowsOld = True
            xPOfs = 3
            xDOfs = 4

        End If


        ' Counts above the caller's limits, gMax for devices and pMax for records, are rejected
        ' before the callback object is touched.
        If (xDeviceAnz > gMax) Or (xStammAnz > pMax) Then

            xErrNumber = 10013
            xErrDescription = "<User defined error>"
            GoTo ErrNo2

        End If

        If elsClbk Is Nothing Then

            xErrNumber = 10014
            xErrDescription = "<User defined error>"

            GoTo ErrNo2

        End If

        ' Counts go to the callback before any record, so it can size its storage first.
        elsClbk.DeviceNrAnz = xDeviceAnz
        elsClbk.StammNrAnz = xStammAnz

        ' - - Stammdaten in Datenstruktur
        ' -------------------------------

        r = 0

        If xSPZRowsOld Then

            For zl = 1 + xPOfs To xStammAnz + xPOfs

                r = r + 1

                elsClbk.SetStamm(r, CInt(Val(xlSheet.Cells(zl, 1).Value)))

                ' - - Geräteberechtigungen in Datenstruktur
                ' -----------------------------------------

                c = 0

                For sp = 1 + xDOfs To xDeviceAnz + xDOfs

                    c = c + 1

                    ' Device numbers are taken from the header only while the first record is
                    ' processed, so each device is passed once.
                    If r = 1 Then

                        elsClbk.SetDevice(c, CInt(Val(xlSheet.Cells(1, sp).Value)))

                    End If

                    xZellWert = xlSheet.Cells(zl, sp).Value

                    ' Empty and blank cells become 0. Text is trimmed and upper-cased, and "X"
                    ' stands for 32. Anything longer than two characters becomes 0, which is
                    ' rejected. For example, " x " gives 32, and "7" is accepted only if zone 7
                    ' was set with SetZeitzone.
                    If IsNothing(xZellWert) Then
                        xZellWert = 0
                    ElseIf Trim(CStr(xZellWert)) = "" Then
                        xZellWert = 0
                    Else

                        xtagc = UCase(Trim(CStr(xZellWert)))

                        If xtagc = "X" Then
                            xtagc = "32"
                        ElseIf Len(xtagc) > 2 Then
                            xtagc = "0"
                        End If

                        xtagi = CInt(Val(xtagc))

                        Select Case xtagi

                            ' Values 1 to 31 must name a zone that is used in this object's zone
                            ' table, and 32 is always accepted. Any other value, including a typed
                            ' 0 or a negative number, fails.
                            Case 1 To 31

                                xZellWert = xtagi
                                xZZoneOK = (xZeitzonenNr(xtagi) > 0)

                            Case 32

                                xZellWert = 32
                                xZZoneOK = True

                            Case Else

                                xZZoneOK = False

                        End Select

                        ' On an invalid entry Excel is brought to the front, the offending cell is
                        ' selected, and the message text and caption are shown before the read
                        ' stops with 10015. Rights already passed to the callback stay there.
                        If xZZoneOK = False Then
                            If (xlApp.WindowState = xlMinimized) Then

                                xlApp.WindowState = xlNormal

                            End If
                            xlSheet.Activate()
                            xlApp.Visible = True
                            xlSheet.Cells(zl, sp).Select()
                            MessageBox(xFrmHnd, zeErrMsg & Chr(0), appID & Chr(0), MB_ICONEXCLAMATION)
                            xErrNumber = 10015
                            xErrDescription = "<User defined error>"
                            GoTo ErrNo2
                        End If

                    End If

                    ' Empty cells are passed as 0, and valid entries as their zone number, with 32
                    ' for "X".
                    elsClbk.SetDeviceRechte(r, c, CInt(Val(xZellWert)))

                Next

            Next

        Else

            ' Column layout: records run across the columns from D and devices down the rows from
            ' row 5, read with the same cell rules as the row layout.
            For sp = 1 + xDOfs To xStammAnz + xDOfs

                r = r + 1

                elsClbk.SetStamm(r, CInt(Val(xlSheet.Cells(1, sp).Value)))

                ' - - Geräteberechtigung in Datenstruktur
                ' ---------------------------------------

                c = 0

                For zl = 1 + xPOfs To xDeviceAnz + xPOfs

                    c = c + 1

                    If r = 1 Then

                        elsClbk.SetDevice(c, CInt(Val(xlSheet.Cells(zl, 1).Value)))

                    End If

                    xZellWert = xlSheet.Cells(zl, sp).Value

                    If IsNothing(xZellWert) Then
                        xZellWert = 0
                    ElseIf Trim(CStr(xZellWert)) = "" Then
                        xZellWert = 0
                    Else

                        xtagc = UCase(Trim(CStr(xZellWert)))

                        If xtagc = "X" Then
                            xtagc = "32"
                        ElseIf Len(xtagc) > 2 Then
                            xtagc = "0"
                        End If

                        xtagi = CInt(Val(xtagc))

                        Select Case xtagi

                            Case 1 To 31

                                xZellWert = xtagi
                                xZZoneOK = (xZeitzonenNr(xtagi) > 0)

                            Case 32

                                xZellWert = 32
                                xZZoneOK = True

                            Case Else

                                xZZoneOK = False

                        End Select

                        If xZZoneOK = False Then
                            If (xlApp.WindowState = xlMinimized) Then

                                xlApp.WindowState = xlNormal

                            End If

                            xlSheet.Activate()
                            xlApp.Visible = True
                            xlSheet.Cells(zl, sp).Select()
                            MessageBox(xFrmHnd, zeErrMsg & Chr(0), appID & Chr(0), MB_ICONEXCLAMATION)
                            xErrNumber = 10015
                            xErrDescription = "<User defined error>"

                            GoTo ErrNo2
                        End If

                    End If

                    elsClbk.SetDeviceRechte(r, c, CInt(Val(xZellWert)))

                Next

            Next

        End If

        SchliessPlanHolen = True

ErrNo2:
        On Error Resume Next

        ' Cleanup only releases references; the workbook and Excel stay open in both the success
        ' and the failure case.
        If Not xlRange Is Nothing Then xlRange = Nothing
        If Not xlCell Is Nothing Then xlCell = Nothing
        If Not xlSheetX Is Nothing Then xlSheetX = Nothing
        If Not xlSheet Is Nothing Then xlSheet = Nothing
        If Not xlBook Is Nothing Then xlBook = Nothing
        If Not xlApp Is Nothing Then xlApp = Nothing

        Exit Function
ErrNo1:
        ' A runtime error keeps the result False and records the error number and text for
        ' ErrNumber and ErrDescription.
        xErrNumber = Err.Number
        xErrDescription = Err.Description

        Resume ErrNo2

    End Function

End Class
