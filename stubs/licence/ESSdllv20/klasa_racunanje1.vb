' Stand-in of the outside COM component ESSdllv20, class klasa_racunanje1 (ProgId
' "ESSdllv20.klasa_racunanje1"), which part 001 makes with CreateObject. It answers what it can answer
' here, the installation probe and the installation folder, and refuses the licence code: racunanje_bc1
' raises an error, as the component does where it cannot make one, and the checks stop there.
Imports System.Runtime.InteropServices

<ProgId("ESSdllv20.klasa_racunanje1")>
Public Class klasa_racunanje1

    ''' <summary>The installation probe of the licence checks: the component is there, and answers with
    ''' its version.</summary>
    Public Function racunanje_proba() As String
        Return GetType(klasa_racunanje1).Assembly.GetName().Version.ToString()
    End Function

    ''' <summary>The licence code of this computer, which the checks look up on the licence server: not
    ''' to be had from a stand-in.</summary>
    Public Function racunanje_bc1() As String
        Throw New COMException("ESSdllv20: licencni kod nije dostupan.")
    End Function

    ''' <summary>The folder the program is installed in: the one this component lies in.</summary>
    Public Function ocitaj_putanju() As String
        Return IO.Path.GetDirectoryName(GetType(klasa_racunanje1).Assembly.Location)
    End Function

End Class
