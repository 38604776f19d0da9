' Holds two fixed-layout configuration records, an OEM variant and an ACM1 variant, each rebuilt
' from one flat byte array. Call Initialize on a record before FillStructure: Initialize sizes the
' arrays and creates space-padded or zero-padded fixed-length strings, and FillStructure
' overwrites those strings one character at a time. FillStructure moves a single cursor through
' the buffer in declaration order, so the order and widths of the fields define the byte layout.
' Each byte becomes one character through Chr, and no numeric conversion happens here. The third
' structure, SPS_ConfigType_ACM2, holds only section comments.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module SPS1
	
	''' <summary>
	''' The OEM layout takes 9 description blocks of DESCLEN bytes, then 4 flag bytes, 4096 data
	''' bytes, 2+2 word bytes and 8+8 longword bytes, for a total of 9*DESCLEN + 4120 bytes.
	''' </summary>
	Private Structure SPS_ConfigType_OEM
		<VBFixedString(80)> Public Beschreibung As VB6.FixedLengthString
		<VBFixedString(80)> Public E_Beschreibung() As VB6.FixedLengthString
		<VBFixedString(80)> Public A_Beschreibung() As VB6.FixedLengthString
		<VBFixedString(80)> Public Z_Beschreibung() As VB6.FixedLengthString
		''' <summary>
		''' Each element holds one raw byte as a character, and Initialize presets all four elements
		''' to "0".
		''' </summary>
		Public Z_Edit_Ok() As Char
		''' <summary>
		''' This 4096-character block is copied byte for byte and is not interpreted inside this
		''' structure.
		''' </summary>
		<VBFixedString(4096)> Public EepData As VB6.FixedLengthString
		'******* WORD *************
		<VBFixedString(2)> Public ZM_Eingaenge As VB6.FixedLengthString
		<VBFixedString(2)> Public ZM_Ausgaenge As VB6.FixedLengthString
		'******* LONGWORD *********
		<VBFixedString(8)> Public SPS_I1 As VB6.FixedLengthString
		<VBFixedString(8)> Public SPS_I2 As VB6.FixedLengthString
		''' <summary>
		''' Without this call the string fields stay Nothing and the arrays stay unallocated, so
		''' FillStructure would fail on the first Mid or index.
		''' </summary>
		Public Sub Initialize()
			' ReDim(1) gives two elements and ReDim(3) gives four, which matches the number of
			' read loops per array in FillStructure.
			ReDim E_Beschreibung(1)
			ReDim A_Beschreibung(1)
			ReDim Z_Beschreibung(3)
			ReDim Z_Edit_Ok(3)
			Me.Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
			Me.E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.A_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.A_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.Z_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.Z_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.Z_Beschreibung(2) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.Z_Beschreibung(3) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.Z_Edit_Ok(0) = CChar("0")
			Me.Z_Edit_Ok(1) = CChar("0")
			Me.Z_Edit_Ok(2) = CChar("0")
			Me.Z_Edit_Ok(3) = CChar("0")
			Me.EepData = New VB6.FixedLengthString(4096, " ")
			Me.ZM_Eingaenge = New VB6.FixedLengthString(2, " ")
			Me.ZM_Ausgaenge = New VB6.FixedLengthString(2, " ")
			Me.SPS_I1 = New VB6.FixedLengthString(8, " ")
			Me.SPS_I2 = New VB6.FixedLengthString(8, " ")
		End Sub
		
		''' <summary>
		''' FillStructure reads bArray from index 0 and throws IndexOutOfRangeException if the array
		''' is shorter than the layout. Bytes past the end of the layout are ignored.
		''' </summary>
		Sub FillStructure(ByRef bArray() As Byte)
			Dim i As Integer
			' LauferByte starts at the Integer default of 0 and is never reset, so each loop
			' continues where the previous one stopped.
			Dim LauferByte As Integer
			
			i = 1
			Do
				' The Mid statement replaces the i-th character in place, so Value keeps its fixed
				' length while each byte fills one position.
				Mid(Me.Beschreibung.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do
				Mid(Me.E_Beschreibung(0).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do
				Mid(Me.E_Beschreibung(1).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			
			i = 1
			Do
				Mid(Me.A_Beschreibung(0).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do
				Mid(Me.A_Beschreibung(1).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do
				Mid(Me.Z_Beschreibung(0).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			
			i = 1
			Do
				Mid(Me.Z_Beschreibung(1).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do
				Mid(Me.Z_Beschreibung(2).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do
				Mid(Me.Z_Beschreibung(3).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			' The four flag bytes start at offset 9*DESCLEN, right after the last description
			' block.
			Z_Edit_Ok(0) = Chr(bArray(LauferByte))
			LauferByte = LauferByte + 1
			Z_Edit_Ok(1) = Chr(bArray(LauferByte))
			LauferByte = LauferByte + 1
			Z_Edit_Ok(2) = Chr(bArray(LauferByte))
			LauferByte = LauferByte + 1
			Z_Edit_Ok(3) = Chr(bArray(LauferByte))
			LauferByte = LauferByte + 1
			
			' EepData starts at offset 9*DESCLEN + 4 and ends at 9*DESCLEN + 4100.
			i = 1
			Do
				Mid(Me.EepData.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 4096
			i = 1
			Do
				Mid(Me.ZM_Eingaenge.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 2
			i = 1
			Do
				Mid(Me.ZM_Ausgaenge.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 2
			' SPS_I1 starts at offset 9*DESCLEN + 4104, and SPS_I2 follows at 9*DESCLEN + 4112.
			i = 1
			Do
				Mid(Me.SPS_I1.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 8
			i = 1
			Do
				Mid(Me.SPS_I2.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 8
		End Sub
	End Structure
	
	''' <summary>
	''' The ACM1 layout totals 8*DESCLEN + 4832 bytes: 8 description blocks, 4 edit bytes, 4096 data
	''' bytes, 66 spare bytes, 2+4+4 word bytes, 8+8 longword bytes and 4×160 text bytes.
	''' </summary>
	Private Structure SPS_ConfigType_ACM1
		'WORD-Parameter
		<VBFixedString(80)> Public Beschreibung As VB6.FixedLengthString
		<VBFixedString(80)> Public E_Beschreibung() As VB6.FixedLengthString
		''' <summary>
		''' This variant has one output description instead of the two in the OEM variant, so every
		''' later field sits one DESCLEN earlier than in that layout.
		''' </summary>
		<VBFixedString(80)> Public A_Beschreibung As VB6.FixedLengthString
		<VBFixedString(80)> Public Z_Beschreibung() As VB6.FixedLengthString
		<VBFixedString(80)> Public Z_Edit() As Char
		<VBFixedString(4096)> Public EepData As VB6.FixedLengthString
		'********* SPARE ZM-Eing./-Ausg.***
		<VBFixedString(66)> Public Z66 As VB6.FixedLengthString
		'********* SPARE Beschreibungen ***
		'****************************************************************************
		'********* WORD-Parameter ***************************************************
		'****************************************************************************
		'********* ZAEHLER / ZM *****************************************************
		<VBFixedString(2)> Public ExternalReaders As VB6.FixedLengthString
		'******* ZAEHLER / ZM ***
		<VBFixedString(4)> Public SPS_S1 As VB6.FixedLengthString
		<VBFixedString(4)> Public SPS_S2 As VB6.FixedLengthString
		'****************************************************************************
		'********* LONGWORD-Parameter ***********************************************
		'****************************************************************************
		<VBFixedString(8)> Public SPS_I1 As VB6.FixedLengthString
		<VBFixedString(8)> Public SPS_I2 As VB6.FixedLengthString
		<VBFixedString(160)> Public SPS_C1 As VB6.FixedLengthString
		<VBFixedString(160)> Public SPS_C2 As VB6.FixedLengthString
		<VBFixedString(160)> Public SPS_C3 As VB6.FixedLengthString
		<VBFixedString(160)> Public SPS_C4 As VB6.FixedLengthString
		''' <summary>
		''' Initialize follows the same order rule as the OEM variant: it must run before
		''' FillStructure, which assumes the arrays and strings already exist.
		''' </summary>
		Public Sub Initialize()
			Dim i As Integer
			ReDim E_Beschreibung(1)
			ReDim Z_Beschreibung(3)
			ReDim Z_Edit(3)
			Me.Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
			Me.E_Beschreibung(0) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.E_Beschreibung(1) = New VB6.FixedLengthString(DESCLEN, " ")
			Me.A_Beschreibung = New VB6.FixedLengthString(DESCLEN, " ")
			For i = 0 To 3
				Me.Z_Beschreibung(i) = New VB6.FixedLengthString(DESCLEN, " ")
			Next i
			For i = 0 To 3
				Me.Z_Edit(i) = " "
			Next i
			Me.EepData = New VB6.FixedLengthString(4096, " ")
			Me.Z66 = New VB6.FixedLengthString(66, " ")
			' The word and longword fields here are padded with "0" rather than spaces, so an
			' unfilled record shows zeros in them.
			Me.ExternalReaders = New VB6.FixedLengthString(2, "0")
			Me.SPS_S1 = New VB6.FixedLengthString(4, "0")
			Me.SPS_S2 = New VB6.FixedLengthString(4, "0")
			Me.SPS_I1 = New VB6.FixedLengthString(8, "0")
			Me.SPS_I2 = New VB6.FixedLengthString(8, "0")
			Me.SPS_C1 = New VB6.FixedLengthString(160, " ")
			Me.SPS_C2 = New VB6.FixedLengthString(160, " ")
			Me.SPS_C3 = New VB6.FixedLengthString(160, " ")
			Me.SPS_C4 = New VB6.FixedLengthString(160, " ")
		End Sub
		
		''' <summary>
		''' FillStructure uses the same cursor walk as the OEM variant but follows this layout. An
		''' input shorter than 8*DESCLEN + 4832 bytes raises IndexOutOfRangeException partway
		''' through and leaves the earlier fields already overwritten.
		''' </summary>
		Sub FillStructure(ByRef bArray() As Byte)
			Dim i As Integer 'Integer-Zaehler
			Dim LauferByte As Integer 'BArray-Laeufer
			
			i = 1 'Beschreibung einlesen
			Do 
				Mid(Me.Beschreibung.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1 'E-Beschreibung einlesen
			Do 
				Mid(Me.E_Beschreibung(0).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do 
				Mid(Me.E_Beschreibung(1).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1 'A-Beschreibung einlesen
			Do 
				Mid(Me.A_Beschreibung.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1 'Z-Beschreibung einlesen
			Do 
				Mid(Me.Z_Beschreibung(0).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do 
				Mid(Me.Z_Beschreibung(1).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do 
				Mid(Me.Z_Beschreibung(2).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			i = 1
			Do 
				Mid(Me.Z_Beschreibung(3).Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= DESCLEN
			' The four edit bytes start at offset 8*DESCLEN, and each is read as one character.
			For i = 0 To 3
				Me.Z_Edit(i) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
			Next i
			' EepData covers offsets 8*DESCLEN + 4 through 8*DESCLEN + 4099.
			i = 1 'EepData
			Do 
				Mid(Me.EepData.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 4096
			' The spare block starts at offset 8*DESCLEN + 4100.
			i = 1 'SPARE
			Do 
				Mid(Me.Z66.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 66
			' ExternalReaders starts at offset 8*DESCLEN + 4166, and SPS_S1 and SPS_S2 follow at
			' +4168 and +4172.
			i = 1
			Do 
				Mid(Me.ExternalReaders.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 2
			i = 1
			Do 
				Mid(Me.SPS_S1.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 4
			i = 1
			Do 
				Mid(Me.SPS_S2.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 4
			' SPS_I1 starts at offset 8*DESCLEN + 4176, and SPS_I2 follows at +4184.
			i = 1
			Do 
				Mid(Me.SPS_I1.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 8
			i = 1
			Do 
				Mid(Me.SPS_I2.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 8
			' The four 160-byte blocks start at 8*DESCLEN + 4192, +4352, +4512 and +4672, and the
			' last one ends the layout at +4832.
			i = 1
			Do 
				Mid(Me.SPS_C1.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 160
			i = 1
			Do 
				Mid(Me.SPS_C2.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 160
			i = 1
			Do 
				Mid(Me.SPS_C3.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 160
			i = 1
			Do 
				Mid(Me.SPS_C4.Value, i, 1) = Chr(bArray(LauferByte))
				LauferByte = LauferByte + 1
				i = i + 1
			Loop While i <= 160
		End Sub
	End Structure
	
	Partial Private Structure SPS_ConfigType_ACM2
		'WORD-Parameter
		'********* SPARE ZM-Eing./-Ausg.***
		'********* SPARE Beschreibungen ***
		'****************************************************************************
		'********* WORD-Parameter ***************************************************
		'****************************************************************************
		'********* ZAEHLER / ZM *****************************************************
		'******* ZAEHLER / ZM ***
		'****************************************************************************
		'********* LONGWORD-Parameter ***********************************************
		'****************************************************************************
		
	End Structure
End Module
