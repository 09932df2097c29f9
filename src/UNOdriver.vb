' Command-line driver that turns its first argument into a text command, writes it to a serial
' device on COM10 and prints the device's one-line reply. Main checks the argument against a fixed
' list of tokens. Most tokens are forwarded in upper case. UP, DOWN, LAYDOWN and TURN each expand
' into two pin commands sent in a fixed order, and any other token prints a usage list. Every
' SendSerialData call opens and closes the port itself and waits for its reply, so one command is
' answered before the next is written. ReceiveSerialData and MOTOdrive are further port helpers:
' the first collects lines until a second of silence, the second repeats a command while the
' device answers with a nonzero digit.
Option Compare Text
Imports System.IO.Ports
Module UNOdriver
    Public returnchart As String
  
    ''' <summary>
    ''' Only Motoargs(0) is read and any further arguments are ignored. One process run therefore
    ''' sends one token, or two commands for the composite tokens.
    ''' </summary>
    Sub Main(ByVal Motoargs() As String)
        If Motoargs.Length <> 0 Then

            ' Under Option Compare Text the Case labels match without regard to case, so "up"
            ' selects UP. UCase in the forwarding branches makes the device receive the upper-case
            ' spelling, so "p3h" is sent as "P3H".
            Select Case UCase(Motoargs(0))
                ' Pin tokens are passed through unchanged apart from upper-casing. Only the pin
                ' numbers and suffixes listed in these Case labels reach the port; any other pin
                ' token falls to Case Else.
                Case "P2L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P2H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P3L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P3H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P4L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P4H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P5L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P5H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P6L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P6H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P7L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P7H"
                    SendSerialData(UCase(Motoargs(0)))

                Case "P8L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P8H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P9L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P9H"
                    SendSerialData(UCase(Motoargs(0)))


                Case "P23H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P23L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P24H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P24L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P25H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P25L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P26H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P26L"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P27H"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P27L"
                    SendSerialData(UCase(Motoargs(0)))
                ' PA0 to PA5, P8R to P12R, COLOR and INITIAL are forwarded the same way. Whatever
                ' the device answers is only printed by SendSerialData and is not used here.
                Case "PA0"
                    SendSerialData(UCase(Motoargs(0)))
                Case "PA1"
                    SendSerialData(UCase(Motoargs(0)))
                Case "PA2"
                    SendSerialData(UCase(Motoargs(0)))
                Case "PA3"
                    SendSerialData(UCase(Motoargs(0)))
                Case "PA4"
                    SendSerialData(UCase(Motoargs(0)))
                Case "PA5"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P8R"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P9R"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P10R"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P11R"
                    SendSerialData(UCase(Motoargs(0)))
                Case "P12R"
                    SendSerialData(UCase(Motoargs(0)))
                Case "COLOR"
                    SendSerialData(UCase(Motoargs(0)))
                Case "INITIAL"
                    SendSerialData(UCase(Motoargs(0)))

                ' UP and DOWN drive a pair of pins to opposite states, raising one pin before
                ' lowering the other. Each SendSerialData call blocks until its reply line arrives
                ' and closes the port, so the second command is written only after the first has
                ' been answered.
                Case "UP"
                    SendSerialData("P8H")
                    SendSerialData("P9L")
                Case "DOWN"
                    SendSerialData("P9H")
                    SendSerialData("P8L")

                ' LAYDOWN and TURN use the same two-step pattern on P4 and P5: LAYDOWN raises P4
                ' then lowers P5, and TURN raises P5 then lowers P4.
                Case "LAYDOWN"
                    SendSerialData("P4H")
                    SendSerialData("P5L")
             

                Case "TURN"
                    SendSerialData("P5H")
                    SendSerialData("P4L")


                Case "ENTER"
                    SendSerialData(UCase(Motoargs(0)))

                ' From here the labels send literal strings. Because the labels match any casing,
                ' lower-case input such as "coloron" still sends the upper-case "COLORON".
                Case "COLORON"
                    SendSerialData("COLORON")

                Case "COLOROFF"
                    SendSerialData("COLOROFF")

                Case "RSENSEON"
                    SendSerialData("RSENSEON")

                Case "RSENSEOFF"
                    SendSerialData("RSENSEOFF")

                Case "M1F"
                    SendSerialData("M1F")
                Case "M1B"
                    SendSerialData("M1B")
                Case "M1T"
                    SendSerialData("M1T")
                Case "M2F"
                    SendSerialData("M2F")
                Case "M2B"
                    SendSerialData("M2B")
                Case "M2T"
                    SendSerialData("M2T")
                Case "M3F"
                    SendSerialData("M3F")
                Case "M3B"
                    SendSerialData("M3B")
                Case "M3T"
                    SendSerialData("M3T")

                Case "M4F"
                    SendSerialData("M4F")
                Case "M4B"
                    SendSerialData("M4B")
                Case "M4T"
                    SendSerialData("M4T")

                Case "M5F"
                    SendSerialData("M5F")
                Case "M5B"
                    SendSerialData("M5B")


                Case "FSSTART"
                    SendSerialData("FSSTART")
                Case "FSDONE"
                    SendSerialData("FSDONE")
                Case "GLUE"
                    SendSerialData("GLUE")
                Case "BLESTART"
                    SendSerialData("BLESTART")
                Case "BLEDONE"
                    SendSerialData("BLEDONE")
                Case "MTFSTART"
                    SendSerialData("MTFSTART")
                Case "MTFDONE"
                    SendSerialData("MTFDONE")
                Case "UV"
                    SendSerialData("UV")
                Case "HOME"
                    SendSerialData("HOME")
                Case "ALARMON"
                    SendSerialData("ALARMON")
                Case "ALARMOFF"
                    SendSerialData("ALARMOFF")
                ' An unknown token prints the usage list and opens no port, so nothing reaches the
                ' device. Main still returns normally, so the process gives no error exit code.
                Case Else
                    Console.WriteLine("Please add one option at least as below for Audio&Color:")
                    Console.WriteLine("COLORON       'Camera LED on with Color sensor' ")
                    Console.WriteLine("COLOROFF      'Camera LED off with Color sensor")
                    Console.WriteLine("RSENSEON      'Camera LED status with Color LED, ")
                    Console.WriteLine("RSENSEOFF     'Camera LED status with Color LED,")
                    Console.WriteLine("ALARMON       'Alarm on'")
                    Console.WriteLine("ALARMOFF      'Alarm off'")
                    Console.WriteLine("UP            'Cylinder UP'")
                    Console.WriteLine("DOWN          'Cylinder down'")
                    Console.WriteLine("TURN          'Cylinder turn'")
                    Console.WriteLine("COLOR         'Get Color value from Color sensor' ")
                    Console.WriteLine("ENTER         'Input a Enter key to program'")
                    Console.WriteLine("Laydown       'Cylinder Lay down'")
                    Console.WriteLine("Please add one option at least as below for 4combine1:")
                    Console.WriteLine("M1F        Motor1 move forward")
                    Console.WriteLine("M1B        Motor1 move backward")
                    Console.WriteLine("M1T        Motor1 STOP")
                    Console.WriteLine("P23L ~ P27L    UNO Channel control")
                    Console.WriteLine("P23H ~ P27H    UNO Channel control")
                    Console.WriteLine("M2F        Motor2 move forward")
                    Console.WriteLine("M2B        Motor2 move backward")
                    Console.WriteLine("M2T        Motor2 STOP")
                    Console.WriteLine("M3F        Motor3 move forward")
                    Console.WriteLine("M3B        Motor3 move backward")
                    Console.WriteLine("M3T        Motor3 STOP")
                    Console.WriteLine("M4F        Motor4 move forward")
                    Console.WriteLine("M4B        Motor4 move backward")
                    Console.WriteLine("M5F        Motor4 move forward")
                    Console.WriteLine("M5B        Motor4 move backward")
                    Console.WriteLine("M4T        Motor4 STOP")
                    Console.WriteLine("UV         UV light start")
                    Console.WriteLine("FSSTART    Start Focus test")
                    Console.WriteLine("FSDONE     Focus test finished")
                    Console.WriteLine("GLUE       Start glue +UV")
                    Console.WriteLine("BLESTART   Start Blemish test")
                    Console.WriteLine("BLEDONE    Blemish test finished")
                    Console.WriteLine("MTFSTART   Start MTF test")
                    Console.WriteLine("MTFDONE    MTF test finished")
                    Console.WriteLine("HOME       All motor back to start position ")

            End Select


        Else
            ' With no arguments the same usage list is printed and COM10 is never opened.
            Console.WriteLine("Please add one option at least as below for Audio&Color:")
            Console.WriteLine("COLORON       'Camera LED on with Color sensor' ")
            Console.WriteLine("COLOROFF      'Camera LED off with Color sensor")
            Console.WriteLine("RSENSEON      'Camera LED status with Color LED, ")
            Console.WriteLine("RSENSEOFF     'Camera LED status with Color LED,")
            Console.WriteLine("ALARMON       'Alarm on'")
            Console.WriteLine("ALARMOFF      'Alarm off'")
            Console.WriteLine("UP            'Cylinder UP'")
            Console.WriteLine("DOWN          'Cylinder down'")
            Console.WriteLine("TURN          'Cylinder turn'")
            Console.WriteLine("COLOR         'Get Color value from Color sensor' ")
            Console.WriteLine("ENTER         'Input a Enter key to program'")
            Console.WriteLine("Laydown       'Cylinder Lay down'")
            Console.WriteLine("Please add one option at least as below for 4combine1:")
            Console.WriteLine("P23L ~ P27L    UNO Channel control")
            Console.WriteLine("P23H ~ P27H    UNO Channel control")
            Console.WriteLine("M1F        Motor1 move forward")
            Console.WriteLine("M1B        Motor1 move backward")
            Console.WriteLine("M1T        Motor1 STOP")
            Console.WriteLine("M2F        Motor2 move forward")
            Console.WriteLine("M2B        Motor2 move backward")
            Console.WriteLine("M2T        Motor2 STOP")
            Console.WriteLine("M3F        Motor3 move forward")
            Console.WriteLine("M3B        Motor3 move backward")
            Console.WriteLine("M3T        Motor3 STOP")
            Console.WriteLine("M4F        Motor4 move forward")
            Console.WriteLine("M4B        Motor4 move backward")
            Console.WriteLine("M4T        Motor4 STOP")
            Console.WriteLine("M5F        Motor4 move forward")
            Console.WriteLine("M5B        Motor4 move backward")
            Console.WriteLine("UV         UV light start")
            Console.WriteLine("FSSTART    Start Focus test")
            Console.WriteLine("FSDONE     Focus test finished")
            Console.WriteLine("GLUE       Start glue")
            Console.WriteLine("BLESTART   Start Blemish test")
            Console.WriteLine("BLEDONE    Blemish test finished")
            Console.WriteLine("MTFSTART   Start MTF test")
            Console.WriteLine("MTFDONE    MTF test finished")
            Console.WriteLine("HOME       All motor back to start position ")

        End If
    End Sub


    ''' <summary>
    ''' OpenSerialPort with only a port name applies the SerialPort defaults for speed and framing.
    ''' The command is written with no line terminator, and the first non-empty reply line is
    ''' printed. The reply goes only to the console; the callers in Main ignore the return value.
    ''' </summary>
    Public Function SendSerialData(ByVal data As String) As String
        Dim getback As String = ""
        ' Using closes COM10 even when Write or ReadLine throws. Each later call, including the
        ' second half of UP or DOWN, reopens the same port by name.
        Using Mycomm As SerialPort = My.Computer.Ports.OpenSerialPort("COM10")
            Mycomm.Write(data)
            ' ReadTimeout is left at its default of no limit, so each ReadLine blocks until a line
            ' ending in the port's NewLine arrives. An empty line leaves getback empty, and the
            ' loop reads again.
            While getback = ""
                getback = Mycomm.ReadLine
            End While
            Console.WriteLine(getback)
        End Using
    End Function


    ''' <summary>
    ''' Collects lines until the device is silent for one second and joins them with vbNewLine. If
    ''' nothing arrives within the first second it returns an empty string. Main does not call it.
    ''' </summary>
    Public Function ReceiveSerialData() As String
        ' Receiving function
        Dim Incoming As String = ""
        Using Mycomm As SerialPort = My.Computer.Ports.OpenSerialPort("COM10")
            ' ReadLine never returns Nothing: once no further line comes within ReadTimeout it
            ' throws TimeoutException, which ends the collection.
            Mycomm.ReadTimeout = 1000
            While True
                ' line is reset to Nothing on each pass. A caught timeout therefore leaves it
                ' Nothing and ends the loop, while a received line is kept even when it is empty.
                Dim line As String = Nothing
                Try
                    line = Mycomm.ReadLine
                Catch ex As TimeoutException
                End Try

                If line Is Nothing Then
                    Exit While
                End If
                ' Example: the lines "A" and "B" followed by a second of silence give "A" &
                ' vbNewLine & "B" & vbNewLine, because every line, the last included, gets a
                ' trailing newline.
                Incoming &= line + vbNewLine
            End While
        End Using
        Return Incoming
    End Function


    ''' <summary>
    ''' Repeats a motor command while the device keeps confirming it. The first character of each
    ''' reply is turned into a Boolean by VB string conversion: a nonzero digit gives True and "0"
    ''' gives False. A character that is not numeric, or an empty reply line, raises
    ''' InvalidCastException, which passes through the Finally after the port is disposed.
    ''' </summary>
    Public Function MOTOdrive(ByVal data As String) As String
        Dim answer As Boolean
        Dim Mycomm As SerialPort
        ' The port is opened before the Try, so if opening fails the Finally does not run.
        Mycomm = My.Computer.Ports.OpenSerialPort("COM10")

        Try
        
            Mycomm.Write(data)
            answer = Left(Mycomm.ReadLine, 1)
            ' Trace: the replies "1", "1", "0" mean data is written three times in total, then the
            ' stop text is written once and the loop ends. If the first reply begins with "0",
            ' data is written only once and the stop text is never sent.
            While answer = True
                Mycomm.Write(data)
                answer = Left(Mycomm.ReadLine, 1)
                If answer = False Then
                    Mycomm.Write("Moto stop command")
                End If
            End While
        Finally
            ' Dispose closes COM10 whether the loop ends normally or through a conversion or read
            ' exception.
            If Mycomm IsNot Nothing Then
                Mycomm.Dispose()
            End If
        End Try

    End Function
 

End Module
