' Converts a WPF Key into a one-character string. Letters become lowercase letters, numeric-keypad
' digits become digits, and a fixed set of Oem punctuation keys become set characters; any other
' key gives an empty string. A shift value of 1 upper-cases the result. KeyUpValue is a public
' module field that no code here reads or writes.
Imports System.Windows

Module Key2Ascii
   Public KeyUpValue As System.Windows.Input.Key


   ''' <summary>
   ''' The key is checked by separate Ifs rather than ElseIf, so every comparison runs. Each Key
   ''' matches at most one branch, so only one assignment takes effect. shiFt is compared only with
   ''' 1; any other value leaves the result lowercase.
   ''' </summary>
   Public Function Key2Asc(KeyIn As System.Windows.Input.Key, ByVal shiFt As Integer) As String

      ' This default makes unmapped keys, such as Space or the top-row digits D0 to D9, return ""
      ' rather than Nothing.
      Key2Asc = ""

      If KeyIn = Input.Key.A Then Key2Asc = "a"
      If KeyIn = Input.Key.B Then Key2Asc = "b"
      If KeyIn = Input.Key.C Then Key2Asc = "c"
      If KeyIn = Input.Key.D Then Key2Asc = "d"
      If KeyIn = Input.Key.E Then Key2Asc = "e"
      If KeyIn = Input.Key.F Then Key2Asc = "f"
      If KeyIn = Input.Key.G Then Key2Asc = "g"
      If KeyIn = Input.Key.H Then Key2Asc = "h"
      If KeyIn = Input.Key.I Then Key2Asc = "i"
      If KeyIn = Input.Key.J Then Key2Asc = "j"
      If KeyIn = Input.Key.K Then Key2Asc = "k"
      If KeyIn = Input.Key.L Then Key2Asc = "l"
      If KeyIn = Input.Key.M Then Key2Asc = "m"
      If KeyIn = Input.Key.N Then Key2Asc = "n"
      If KeyIn = Input.Key.O Then Key2Asc = "o"
      If KeyIn = Input.Key.P Then Key2Asc = "p"
      If KeyIn = Input.Key.Q Then Key2Asc = "q"
      If KeyIn = Input.Key.R Then Key2Asc = "r"
      If KeyIn = Input.Key.S Then Key2Asc = "s"
      If KeyIn = Input.Key.T Then Key2Asc = "t"
      If KeyIn = Input.Key.U Then Key2Asc = "u"
      If KeyIn = Input.Key.V Then Key2Asc = "v"
      If KeyIn = Input.Key.W Then Key2Asc = "w"
      If KeyIn = Input.Key.X Then Key2Asc = "x"
      If KeyIn = Input.Key.Y Then Key2Asc = "y"
      If KeyIn = Input.Key.Z Then Key2Asc = "z"

      ' Only numeric-keypad digits are mapped; the top-row digit keys fall through to "".
      If KeyIn = Input.Key.NumPad0 Then Key2Asc = "0"
      If KeyIn = Input.Key.NumPad1 Then Key2Asc = "1"
      If KeyIn = Input.Key.NumPad2 Then Key2Asc = "2"
      If KeyIn = Input.Key.NumPad3 Then Key2Asc = "3"
      If KeyIn = Input.Key.NumPad4 Then Key2Asc = "4"
      If KeyIn = Input.Key.NumPad5 Then Key2Asc = "5"
      If KeyIn = Input.Key.NumPad6 Then Key2Asc = "6"
      If KeyIn = Input.Key.NumPad7 Then Key2Asc = "7"
      If KeyIn = Input.Key.NumPad8 Then Key2Asc = "8"
      If KeyIn = Input.Key.NumPad9 Then Key2Asc = "9"

      ' These characters are fixed whatever the shift state, because UCase leaves punctuation
      ' unchanged; for example Oem2 with shiFt 1 still gives "?".
      If KeyIn = Input.Key.OemComma Then Key2Asc = ","
      If KeyIn = Input.Key.Oem102 Then Key2Asc = "\"
      If KeyIn = Input.Key.Oem6 Then Key2Asc = ")"
      If KeyIn = Input.Key.OemMinus Then Key2Asc = "-"
      If KeyIn = Input.Key.Oem4 Then Key2Asc = "("
      If KeyIn = Input.Key.OemPeriod Then Key2Asc = "."
      If KeyIn = Input.Key.Oem5 Then Key2Asc = "|"
      If KeyIn = Input.Key.OemPlus Then Key2Asc = "+"
      If KeyIn = Input.Key.Oem2 Then Key2Asc = "?"
      If KeyIn = Input.Key.Oem7 Then Key2Asc = "'"
      If KeyIn = Input.Key.Oem1 Then Key2Asc = ";"
      If KeyIn = Input.Key.Oem3 Then Key2Asc = "~"

      ' UCase of "" is "", so unmapped keys stay empty; for example Key.Q with shiFt 1 gives "Q".
      If shiFt = 1 Then Key2Asc = UCase(Key2Asc)


   End Function

      'http://www.codeproject.com/Articles/126040/WPF-KeyBoard-Extension

End Module
