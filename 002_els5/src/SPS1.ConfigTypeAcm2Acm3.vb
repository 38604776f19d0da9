' Defines two fixed-layout configuration records and decodes a flat byte buffer into them. For
' each structure, Initialize must be called first: it allocates the arrays and gives every field
' its fixed length. FillStructure then walks the buffer with one running index, copying one byte
' per character into the fields in declaration order. The ACM3 record repeats the ACM2 layout
' field for field and adds a 10-character SPS_XX at the end, so its buffer is 10 bytes longer.
Imports els5.SKC1
Imports System.IO.Ports
Imports Microsoft.VisualBasic.Compatibility

Partial Module SPS1


    ' 31022010 gültig ab V 4.0.0.53, spezieller Satzaufbau
    Partial Private Structure SPS_ConfigType_ACM2

        <VBFixedString(80)> Dim Beschreibung As VB6.FixedLengthString    ' Description (ansi)
        ''' <summary>
        ''' The array field stays Nothing until Initialize runs ReDim on it, which gives it two
        ''' elements.
        ''' </summary>
        <VBFixedString(80)> Dim E_Beschreibung() As VB6.FixedLengthString  ' line 0-1 feld No Description  X 93 - E10?
        <VBFixedString(80)> Dim A_Beschreibung As VB6.FixedLengthString  ' locomotive description ' X 289 - A? 
        <VBFixedString(80)> Dim Z_Beschreibung() As VB6.FixedLengthString  ' line 4-7 track description  X777 - Z?
        ''' <summary>
        ''' Holds one character per track description line, four in all. They are read as single
        ''' bytes rather than as DESCLEN-sized blocks.
        ''' </summary>
        <VBFixedString(80)> Dim Z_Edit() As Char   ' Cursorpositionen     X 1025 - Z10

        ''' <summary>
        ''' In the buffer this block starts at offset 8*DESCLEN + 4, after the eight descriptions
        ''' and the four Z_Edit bytes.
        ''' </summary>
        <VBFixedString(4096)> Dim EepData As VB6.FixedLengthString          ' Eeprom-Bereich  X 1029 - BLV 1 

        ''' <summary>
        ''' Starts right after EepData, at offset 8*DESCLEN + 4100.
        ''' </summary>
        <VBFixedString(34)> Dim Z34 As VB6.FixedLengthString  ' ZEILE 34   U+1029 + 4096 + 1                                      
        ''' <summary>
        ''' Starts at offset 8*DESCLEN + 4134 and takes two bytes.
        ''' </summary>
        <VBFixedString(2)> Dim ExternalReaders As VB6.FixedLengthString ' R0,R1

        ''' <summary>
        ''' The two keys start at offsets 8*DESCLEN + 4136 and 8*DESCLEN + 4140.
        ''' </summary>
        <VBFixedString(4)> Dim SPS_S1 As VB6.FixedLengthString  ' Schlüssel 1 STS
        <VBFixedString(4)> Dim SPS_S2 As VB6.FixedLengthString  ' Schlüssel 2 STS
        ''' <summary>
        ''' The two intervals start at offsets 8*DESCLEN + 4144 and 8*DESCLEN + 4152.
        ''' </summary>
        <VBFixedString(8)> Dim SPS_I1 As VB6.FixedLengthString  ' Intervall 1 STS
        <VBFixedString(8)> Dim SPS_I2 As VB6.FixedLengthString  ' Intervall 2 STS
        ''' <summary>
        ''' The four filters start at offsets 8*DESCLEN + 4160, 4320, 4480 and 4640, so the record
        ''' ends at 8*DESCLEN + 4800.
        ''' </summary>
        <VBFixedString(160)> Dim SPS_C1 As VB6.FixedLengthString ' Zugnummer Filter
        <VBFixedString(160)> Dim SPS_C2 As VB6.FixedLengthString ' Zugnummer Filter 
        <VBFixedString(160)> Dim SPS_C3 As VB6.FixedLengthString ' Zugnummer Filter 
        <VBFixedString(160)> Dim SPS_C4 As VB6.FixedLengthString ' Zugnummer Filter "S0000,FFFF;" 

        ''' <summary>
        ''' This must run before FillStructure, because it gives every FixedLengthString its length
        ''' and allocates the three arrays the loops write into. Key, interval and ExternalReaders
        ''' fields start as '0' characters, and the text fields start as spaces.
        ''' </summary>
        Public Sub Initialize()

            Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ' ReDim with upper bound 1 gives two elements, indices 0 and 1.
            ReDim E_Beschreibung(1) : E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ") : E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
            A_Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ' Upper bound 3 gives four elements, indices 0 to 3, matching the four loops in
            ' FillStructure.
            ReDim Z_Beschreibung(3)
            For m As Integer = 0 To 3 : Z_Beschreibung(m) = New VB6.FixedLengthString(DESCLEN, " ") : Next
            ReDim Z_Edit(3)
            For m As Integer = 0 To 3 : Z_Edit(m) = " "c : Next

            EepData = New VB6.FixedLengthString(4096, " ")
            Z34 = New VB6.FixedLengthString(34, " ")
            ExternalReaders = New VB6.FixedLengthString(2, "0")

            SPS_S1 = New VB6.FixedLengthString(4, "0")
            SPS_S2 = New VB6.FixedLengthString(4, "0")

            SPS_I1 = New VB6.FixedLengthString(8, "0")
            SPS_I2 = New VB6.FixedLengthString(8, "0")

            SPS_C1 = New VB6.FixedLengthString(160, " ")
            SPS_C2 = New VB6.FixedLengthString(160, " ")
            SPS_C3 = New VB6.FixedLengthString(160, " ")
            SPS_C4 = New VB6.FixedLengthString(160, " ")

        End Sub
        ''' <summary>
        ''' Copies bArray from index 0 into the fields in declaration order. bx is the running read
        ''' position, and by is the 1-based character position that Mid expects. Chr turns each byte
        ''' into one character, mapping values above 127 through the current ANSI code page. bArray
        ''' needs at least 8*DESCLEN + 4800 bytes, or indexing past its end throws. Any extra bytes
        ''' are ignored.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte)

            Dim bx As Integer
            Dim by As Integer


            bx = 0
            For by = 1 To DESCLEN
                ' The Mid statement overwrites one character in place and cannot lengthen the
                ' string. The field must therefore already have DESCLEN characters from
                ' Initialize.
                Mid(Beschreibung.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' desc
            Next
            For by = 1 To DESCLEN
                Mid(E_Beschreibung(0).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(E_Beschreibung(1).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next

            For by = 1 To DESCLEN
                Mid(A_Beschreibung.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' desc
            Next

            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(0).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(1).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(2).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(3).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            ' Z_Edit is a plain Char array, so it is indexed from 0 and assigned directly instead
            ' of through Mid.
            For by = 0 To 3
                Z_Edit(by) = Chr(bArray(bx)) : bx += 1
            Next

            ' Copies 4096 bytes, taking bx from 8*DESCLEN + 4 to 8*DESCLEN + 4100.
            For by = 1 To 4096
                Mid(EepData.Value, by, 1) = Chr(bArray(bx)) : bx += 1      ' EEP
            Next
            For by = 1 To 34
                Mid(Z34.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next

            For by = 1 To 2
                Mid(ExternalReaders.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' R0,R1
            Next

            ' The key fields begin at bx = 8*DESCLEN + 4136.
            For by = 1 To 4
                Mid(SPS_S1.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 1 
            Next
            For by = 1 To 4
                Mid(SPS_S2.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 2 
            Next

            For by = 1 To 8
                Mid(SPS_I1.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 1 
            Next
            For by = 1 To 8
                Mid(SPS_I2.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 2 
            Next

            For by = 1 To 160
                Mid(SPS_C1.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To 160
                Mid(SPS_C2.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To 160
                Mid(SPS_C3.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            ' After this loop bx equals 8*DESCLEN + 4800, the full ACM2 record length.
            For by = 1 To 160
                Mid(SPS_C4.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next

        End Sub

    End Structure

    ' 08022011 neu ab 5.0.012
    ' 09032011 Einfügen Autobahntext: SPS_XX
    Private Structure SPS_ConfigType_ACM3 ' V 5.0.012

        ''' <summary>
        ''' Field order and widths up to SPS_C4 match the ACM2 structure exactly, so both
        ''' FillStructure methods read the same offsets for these fields.
        ''' </summary>
        <VBFixedString(80)> Dim Beschreibung As VB6.FixedLengthString    ' Description (ansi)
        <VBFixedString(80)> Dim E_Beschreibung() As VB6.FixedLengthString  ' line 0-1 feld No Description  X 93 - E10?
        <VBFixedString(80)> Dim A_Beschreibung As VB6.FixedLengthString  ' locomotive description ' X 289 - A? 
        <VBFixedString(80)> Dim Z_Beschreibung() As VB6.FixedLengthString  ' line 4-7 track description  X777 - Z?
        <VBFixedString(80)> Dim Z_Edit() As Char   ' Cursorpositionen     X 1025 - Z10

        ''' <summary>
        ''' In the buffer this block starts at offset 8*DESCLEN + 4.
        ''' </summary>
        <VBFixedString(4096)> Dim EepData As VB6.FixedLengthString          ' Eeprom-Bereich  X / 29. 4096 

        <VBFixedString(34)> Dim Z34 As VB6.FixedLengthString  ' ZEILE 34   U+1029 + 4096 + 1                                      
        <VBFixedString(2)> Dim ExternalReaders As VB6.FixedLengthString ' R0,R1

        <VBFixedString(4)> Dim SPS_S1 As VB6.FixedLengthString  ' Schlüssel 1 STS
        <VBFixedString(4)> Dim SPS_S2 As VB6.FixedLengthString  ' Schlüssel 2 STS
        <VBFixedString(8)> Dim SPS_I1 As VB6.FixedLengthString  ' Intervall 1 STS
        <VBFixedString(8)> Dim SPS_I2 As VB6.FixedLengthString  ' Intervall 2 STS
        <VBFixedString(160)> Dim SPS_C1 As VB6.FixedLengthString ' Zugnummer Filter
        <VBFixedString(160)> Dim SPS_C2 As VB6.FixedLengthString ' Zugnummer Filter
        <VBFixedString(160)> Dim SPS_C3 As VB6.FixedLengthString ' Zugnummer Filter
        ''' <summary>
        ''' SPS_XX, declared next, follows immediately at offset 8*DESCLEN + 4800.
        ''' </summary>
        <VBFixedString(160)> Dim SPS_C4 As VB6.FixedLengthString ' Zugnummer Filter 

        ' 09032011
        <VBFixedString(10)> Dim SPS_XX As VB6.FixedLengthString

        ''' <summary>
        ''' Does the same as the ACM2 version and also creates a blank 10-character SPS_XX. Without
        ''' that last step SPS_XX would remain Nothing, and the final loop of FillStructure would
        ''' fail on it.
        ''' </summary>
        Public Sub Initialize()

            Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ReDim E_Beschreibung(1) : E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ") : E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
            A_Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
            ReDim Z_Beschreibung(3)
            For m As Integer = 0 To 3 : Z_Beschreibung(m) = New VB6.FixedLengthString(DESCLEN, " ") : Next
            ReDim Z_Edit(3)
            For m As Integer = 0 To 3 : Z_Edit(m) = " "c : Next

            EepData = New VB6.FixedLengthString(4096, " ")
            Z34 = New VB6.FixedLengthString(34, " ")
            ExternalReaders = New VB6.FixedLengthString(2, "0")

            SPS_S1 = New VB6.FixedLengthString(4, "0")
            SPS_S2 = New VB6.FixedLengthString(4, "0")

            SPS_I1 = New VB6.FixedLengthString(8, "0")
            SPS_I2 = New VB6.FixedLengthString(8, "0")

            SPS_C1 = New VB6.FixedLengthString(160, " ")
            SPS_C2 = New VB6.FixedLengthString(160, " ")
            SPS_C3 = New VB6.FixedLengthString(160, " ")
            SPS_C4 = New VB6.FixedLengthString(160, " ")
            ' 09032011
            SPS_XX = New VB6.FixedLengthString(10, " ")
        End Sub
        ''' <summary>
        ''' Reads the ACM2 layout byte for byte, then ten more bytes into SPS_XX, so bArray needs at
        ''' least 8*DESCLEN + 4810 bytes. A buffer sized for an ACM2 record throws once this reaches
        ''' the SPS_XX loop.
        ''' </summary>
        Public Sub FillStructure(ByRef bArray() As Byte)

            Dim bx As Integer
            Dim by As Integer


            bx = 0
            For by = 1 To DESCLEN
                Mid(Beschreibung.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' desc
            Next
            For by = 1 To DESCLEN
                Mid(E_Beschreibung(0).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(E_Beschreibung(1).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next

            For by = 1 To DESCLEN
                Mid(A_Beschreibung.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' desc
            Next

            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(0).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(1).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(2).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To DESCLEN
                Mid(Z_Beschreibung(3).Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 0 To 3
                ' The four cursor bytes sit at offsets 8*DESCLEN through 8*DESCLEN + 3.
                Z_Edit(by) = Chr(bArray(bx)) : bx += 1
            Next

            ' Copies 4096 bytes, taking bx from 8*DESCLEN + 4 to 8*DESCLEN + 4100.
            For by = 1 To 4096  ' 4096 EEP 
                Mid(EepData.Value, by, 1) = Chr(bArray(bx)) : bx += 1      ' EEP
            Next

            For by = 1 To 34  'Z34
                Mid(Z34.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next

            For by = 1 To 2
                Mid(ExternalReaders.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' R0,R1
            Next

            ' The key fields begin at bx = 8*DESCLEN + 4136.
            For by = 1 To 4  'SPS04
                Mid(SPS_S1.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 1 
            Next
            For by = 1 To 4  'SPS04
                Mid(SPS_S2.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 2 
            Next

            For by = 1 To 8  'SPS08
                Mid(SPS_I1.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 1 
            Next
            For by = 1 To 8  'SPS08
                Mid(SPS_I2.Value, by, 1) = Chr(bArray(bx)) : bx += 1       ' STS 2 
            Next

            ' The four filter loops each consume 160 bytes, taking bx from 8*DESCLEN + 4160 to
            ' 8*DESCLEN + 4800.
            For by = 1 To 160
                Mid(SPS_C1.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To 160
                Mid(SPS_C2.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To 160
                Mid(SPS_C3.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            For by = 1 To 160
                Mid(SPS_C4.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next
            ' SPS_XX takes buffer offsets 8*DESCLEN + 4800 to 8*DESCLEN + 4809. After this loop bx
            ' is 8*DESCLEN + 4810.
            For by = 1 To 10
                Mid(SPS_XX.Value, by, 1) = Chr(bArray(bx)) : bx += 1
            Next

        End Sub

    End Structure


End Module
