' Stand-in of USB_Serial2, the outside component that part 001's licence checks ask for the USB licence
' dongle. USBinformacija takes the ';'-separated serial numbers of the dongles that unlock the program and
' answers "KoRiSnIk" when one of them is plugged in. No dongle reader is here: it finds no dongle and
' answers with an empty text, never the answer the checks wait for.
Public Module USB_Serial2

    Public Function USBinformacija(serijski_brojevi As String) As String
        Return ""
    End Function

End Module
