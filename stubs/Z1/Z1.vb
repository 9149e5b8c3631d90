' Stand-in for the DEEPMAX Z1 device, which is not here. It opens one end of a serial line
' (the DEV end of a socat pseudo-terminal pair) at 115200 8N1 and does the device's part:
' it answers the probe frame, and takes a flash file line by line, checking each Intel HEX
' record; the good ones go to its output file (its flash memory). It prints what it receives.
' Usage: mono Z1.exe PORT OUTPUTFILE [GARBLE]
'   GARBLE: number of a record of a flash (1 = first after "S") taken as garbled once, as
'   line noise would: answered "N" and not kept.
Module Z1

    Sub Main(args As String())
        Dim port As New IO.Ports.SerialPort(args(0), 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
        Dim garble = If(args.Length > 2, CInt(args(2)), 0)
        Dim frame As String = Nothing ' Nothing: outside a probe frame
        Dim line As String = Nothing ' Nothing: not flashing
        Dim record = 0
        Dim memory As IO.StreamWriter = Nothing
        port.Open()
        Console.WriteLine("Z1 stand-in on " & args(0) & ", flash memory in " & args(1))
        Do
            Dim ch = ChrW(port.ReadChar())
            If line IsNot Nothing Then
                If ch <> vbCr Then
                    line &= ch
                    Continue Do
                End If
                record += 1
                Dim answer = CheckRecord(line)
                If record = garble Then
                    garble = 0
                    answer = "N"
                End If
                Console.WriteLine("record " & record & " " & line & ": " & answer)
                If answer = "Y" Then memory.WriteLine(line)
                If answer = "E" Then
                    memory.Close()
                    line = Nothing
                Else
                    line = ""
                End If
                port.Write(answer)
            ElseIf ch = ">" Then
                frame = ""
            ElseIf frame IsNot Nothing And ch = "<" Then
                Dim payload = frame.Substring(0, Math.Max(frame.Length - 2, 0))
                Dim answer = If(payload = "01?" And frame = payload & Checksum(payload), ">01*" & Checksum("01*") & "<", "")
                Console.WriteLine("probe >" & frame & "<: " & If(answer = "", "no answer", answer))
                port.Write(answer)
                frame = Nothing
            ElseIf frame IsNot Nothing Then
                frame &= ch
            ElseIf ch = "S" Then
                Console.WriteLine("S: flash started")
                memory = New IO.StreamWriter(args(1))
                record = 0
                line = ""
                port.Write("S")
            End If
        Loop
    End Sub

    ' XOR of the payload's characters, as two hex digits.
    Function Checksum(payload As String) As String
        Dim sum = 0
        For Each c In payload
            sum = sum Xor AscW(c)
        Next
        Return sum.ToString("X2")
    End Function

    ' "Y" for a good record, "E" for a good end-of-file record (type 01), "N" for one whose
    ' byte count or checksum does not add up.
    Function CheckRecord(line As String) As String
        If Not line.StartsWith(":") Or line.Length < 11 Or line.Length Mod 2 = 0 Then Return "N"
        Dim bytes(line.Length \ 2 - 1) As Integer
        Dim sum = 0
        For i = 0 To bytes.Length - 1
            If Not Integer.TryParse(line.Substring(1 + 2 * i, 2), Globalization.NumberStyles.AllowHexSpecifier, Nothing, bytes(i)) Then Return "N"
            sum += bytes(i)
        Next
        If bytes(0) + 5 <> bytes.Length Or sum Mod 256 <> 0 Then Return "N"
        Return If(bytes(3) = 1, "E", "Y")
    End Function
End Module
