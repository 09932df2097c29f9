''' <summary>
''' Stand-in for the UNO controller, a device this machine lacks. It opens a pseudo-terminal,
''' links ./COM10 to its slave and answers each word that UNOdriver writes with one line:
''' P&lt;n&gt;H / P&lt;n&gt;L set pin n and answer "OK", P&lt;n&gt;R answers the level last set (LOW
''' at start), PA&lt;n&gt; answers 0, any other word answers "OK".
''' </summary>
Module UnoBoard
    Private Declare Function posix_openpt Lib "libc.so.6" (ByVal flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc.so.6" (ByVal fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc.so.6" (ByVal fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc.so.6" (ByVal fd As Integer) As IntPtr
    Private Declare Ansi Function open Lib "libc.so.6" (ByVal path As String, ByVal flags As Integer) As Integer
    Private Declare Function read Lib "libc.so.6" (ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    Private Declare Function write Lib "libc.so.6" (ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    Private Declare Ansi Function symlink Lib "libc.so.6" (ByVal target As String, ByVal linkpath As String) As Integer
    Private Declare Ansi Function unlink Lib "libc.so.6" (ByVal path As String) As Integer

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &O400

    Sub Main()
        Dim master As Integer = posix_openpt(O_RDWR Or O_NOCTTY)
        grantpt(master)
        unlockpt(master)
        Dim slave As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptsname(master))
        ' Held open so that the master sees no hang-up while UNOdriver closes and reopens COM10.
        Dim holder As Integer = open(slave, O_RDWR Or O_NOCTTY)
        unlink("COM10")
        symlink(slave, "COM10")

        Dim pins As New Dictionary(Of Integer, String)
        Dim buf(255) As Byte
        Do
            Dim n As Integer = read(master, buf, New IntPtr(buf.Length)).ToInt32()
            If n <= 0 Then Continue Do
            Dim word As String = Text.Encoding.ASCII.GetString(buf, 0, n)
            Console.WriteLine(word)
            Dim reply As String = word & " OK"
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(word, "^P(\d+)([HLR])$")
            If m.Success Then
                Dim pin As Integer = CInt(m.Groups(1).Value)
                If m.Groups(2).Value = "R" Then
                    reply = word & If(pins.ContainsKey(pin), " " & pins(pin), " LOW")
                Else
                    pins(pin) = If(m.Groups(2).Value = "H", "HIGH", "LOW")
                End If
            ElseIf Text.RegularExpressions.Regex.IsMatch(word, "^PA\d+$") Then
                reply = word & " 0"
            End If
            Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(reply & vbLf)
            write(master, bytes, New IntPtr(bytes.Length))
        Loop
    End Sub
End Module
