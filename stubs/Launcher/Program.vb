' Stand-in for the suite's main program, which writes the user's session into the registry settings and then
' starts this window: writes each line of session.txt beside it (application|section|key|value) with
' SaveSetting, then starts DALRENOR.exe (its path is the first argument). Not the suite's code.
Imports System.IO

Public Module Program
    Public Sub Main(ByVal args() As String)
        EscribirSesion(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "session.txt"))
        Process.Start(New ProcessStartInfo(Path.GetFullPath(args(0))) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Public Sub EscribirSesion(ByVal fichero As String)
        For Each linea As String In File.ReadAllLines(fichero)
            Dim campos() As String = linea.Split("|"c)
            If campos.Length = 4 Then SaveSetting(campos(0), campos(1), campos(2), campos(3))
        Next
    End Sub
End Module
