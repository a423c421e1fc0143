' Derives a numeric serial from the MAC address of an IP-enabled network adapter, and CheckKey
' compares a key against a value computed from that serial.
Imports System.Management
Friend Class SecurityManager
    Public Function GetSerial() As Long
        Dim MOC As ManagementClass = New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim MOS As ManagementObjectCollection = MOC.GetInstances
        Dim MacC As String = ""
        ' The last IP-enabled adapter enumerated wins; with none, MacC stays empty and the serial
        ' is 0.
        For Each MO As ManagementObject In MOS
            If CBool(MO("IPEnabled")) Then
                MacC = MO("MacAddress").ToString
            End If
        Next
        MOC.Dispose()
        Dim hex As String = MacC
        Dim dec As Long = 0
        Dim base As Integer = 1
        For i As Integer = 0 To hex.Length - 1
            Dim c As Char = hex(i)
            If Char.IsDigit(c) Then
                ' Each hex character sets dec to twice dec plus its value times 2*base; separators
                ' such as ':' add nothing but still advance base. For "0A": 0, then 0+0+10*4 = 40.
                dec += dec + Integer.Parse(c) * (base * 2)
            ElseIf Char.IsLetter(c) Then
                Select Case c.ToString.ToUpper
                    Case "A"
                        dec += dec + 10 * (base * 2)
                    Case "B"
                        dec += dec + 11 * (base * 2)
                    Case "C"
                        dec += dec + 12 * (base * 2)
                    Case "D"
                        dec += dec + 13 * (base * 2)
                    Case "E"
                        dec += dec + 14 * (base * 2)
                    Case "F"
                        dec += dec + 15 * (base * 2)
                End Select
            End If
            base += 1
        Next
        Return dec
    End Function
    Public Function CheckKey(ByVal key As Long) As Boolean
        Dim serial As Long = GetSerial()
        ' Division here is floating-point, so the sum is a Double rounded into Long; a serial of 0
        ' gives infinity and that conversion throws.
        Dim value As Long = serial * serial + 53 / serial + 113 * (serial / 4)
        Dim f As Boolean = (value = key)
        Return f
    End Function
End Class
