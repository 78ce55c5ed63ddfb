' Stand-in for WPF's System.Windows.Input.Keyboard and Key (PresentationCore), which Mono lacks.
' IsKeyDown reads the live key state of the X display through libX11.
Imports System.Runtime.InteropServices

Namespace System.Windows.Input

	''' <summary>The keys the game polls, with WPF's values.</summary>
	Public Enum Key
		Space = 18
		Up = 24
		Down = 26
		Q = 60
		Z = 69
		NumPad2 = 76
		NumPad8 = 82
	End Enum

	Public NotInheritable Class Keyboard

		<DllImport("libX11.so.6")>
		Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
		End Function
		<DllImport("libX11.so.6")>
		Private Shared Function XKeysymToKeycode(display As IntPtr, keysym As IntPtr) As Byte
		End Function
		<DllImport("libX11.so.6")>
		Private Shared Function XQueryKeymap(display As IntPtr, <Out> keys As Byte()) As Integer
		End Function

		Private Shared Display As IntPtr = IntPtr.Zero

		Private Sub New()
		End Sub

		Public Shared Function IsKeyDown(k As Key) As Boolean
			If Display = IntPtr.Zero Then Display = XOpenDisplay(IntPtr.Zero)
			If Display = IntPtr.Zero Then Return False
			Dim code As Byte = XKeysymToKeycode(Display, New IntPtr(KeySym(k)))
			Dim keys(31) As Byte
			XQueryKeymap(Display, keys)
			Return code <> 0 AndAlso (keys(code \ 8) And (1 << (code Mod 8))) <> 0
		End Function

		Private Shared Function KeySym(k As Key) As Integer
			Select Case k
				Case Key.Space : Return &H20
				Case Key.Up : Return &HFF52
				Case Key.Down : Return &HFF54
				Case Key.Q : Return &H71
				Case Key.Z : Return &H7A
				Case Key.NumPad2 : Return &HFFB2
				Case Else : Return &HFFB8
			End Select
		End Function

	End Class

End Namespace
