' Holds lists of Stamm numbers and device numbers, plus a Stamm-by-device rights table. The lists
' are exposed through Index accessors, probably for COM callers, since the class has a ProgId. The
' count properties size the lists, so a count must be set before the Set and Get calls for that
' list. Setting either count below 1 discards its list and the rights table.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("Clbk_NET.Clbk")> _
Public Class Clbk
	
	Dim xStammNr() As Integer
	Dim xDeviceNr() As Integer
	Dim xDeviceRechte(,) As Integer
	
	Dim xStammNrAnz As Integer
	Dim xDeviceNrAnz As Integer
	
	Dim ReDimStammDone As Boolean
	Dim ReDimDeviceDone As Boolean
	Dim RedimRechteDone As Boolean
	
	''' <summary>
	''' A count of 3 gives indexes 0 to 3, because ReDim sets the upper bound and not the length.
	''' Every set of this count clears earlier entries.
	''' </summary>
	Public Property DeviceNrAnz() As Integer
		Get
			DeviceNrAnz = xDeviceNrAnz
		End Get
		Set(ByVal Value As Integer)
			xDeviceNrAnz = Value
			If xDeviceNrAnz < 1 Then
				' The flags track whether each array exists, so Erase runs only once per
				' allocation.
				If ReDimDeviceDone Then
					Erase xDeviceNr
					ReDimDeviceDone = False
				End If
				
				If RedimRechteDone Then
					Erase xDeviceRechte
					RedimRechteDone = False
				End If
			Else
				ReDim xDeviceNr(xDeviceNrAnz)
				ReDimDeviceDone = True
			End If
		End Set
	End Property
	
	Public Property StammNrAnz() As Integer
		Get
			StammNrAnz = xStammNrAnz
		End Get
		Set(ByVal Value As Integer)
			xStammNrAnz = Value
			If xStammNrAnz < 1 Then
				If ReDimStammDone Then
					Erase xStammNr
					ReDimStammDone = False
				End If
				
				If RedimRechteDone Then
					Erase xDeviceRechte
					RedimRechteDone = False
				End If
			Else
				ReDim xStammNr(xStammNrAnz)
				ReDimStammDone = True
			End If
		End Set
	End Property
	
	Sub SetDevice(ByVal Index As Integer, ByVal DeviceNr As Integer)
		xDeviceNr(Index) = DeviceNr
	End Sub
	
	Function GetDevice(ByVal Index As Integer) As Integer
		GetDevice = xDeviceNr(Index)
	End Function
	
	Sub SetStamm(ByVal Index As Integer, ByVal StammNr As Integer)
		xStammNr(Index) = StammNr
	End Sub
	
	Function GetStamm(ByVal Index As Integer) As Integer
		GetStamm = xStammNr(Index)
	End Function
	
	Sub SetDeviceRechte(ByVal StammIndex As Integer, ByVal DeviceIndex As Integer, ByVal ZZoneNr As Integer)
		' Rights are ignored until both counts are at least 1. The table is sized on the first
		' write, and sized again, without its old values, when a write finds the counts changed.
		If Not (xStammNrAnz < 1 Or xDeviceNrAnz < 1) Then
			If Not RedimRechteDone OrElse UBound(xDeviceRechte, 1) <> xStammNrAnz OrElse UBound(xDeviceRechte, 2) <> xDeviceNrAnz Then
				ReDim xDeviceRechte(xStammNrAnz, xDeviceNrAnz)
				RedimRechteDone = True
			End If
			xDeviceRechte(StammIndex, DeviceIndex) = ZZoneNr
		End If
	End Sub
	
	''' <summary>
	''' Works only after SetDeviceRechte has created the table. Until then, or after a count drops
	''' below 1, the array is Nothing.
	''' </summary>
	Function GetDeviceRechte(ByVal StammIndex As Integer, ByVal DeviceIndex As Integer) As Integer
		GetDeviceRechte = xDeviceRechte(StammIndex, DeviceIndex)
	End Function
End Class
