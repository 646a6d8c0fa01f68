Imports System.IO
Imports System.Text
Imports System.Web
Imports Microsoft.VisualBasic.DateAndTime

Public Class Log
    ''' <summary>
    ''' Zapisuje wiersz danych do pliku logu, tab jako separator, dopisuje datę 
    ''' Należy to tylko uruchamiać w <Try> bez rzucania błędów dalej, ponieważ nie chce tu dopuszczać aby zapis do pliku logu 
    ''' spowodował zatrzymanie transaktcji
    ''' </summary>
    ''' <param name="logFilePath">Ścieżka lub nazwa pliku logu</param>
    ''' <param name="name">Nazwa modułu, procedury, funkcji (coś co pozwoli nam zorientować się co to jest za wpis)</param>
    ''' <param name="value">Wiersz danych do wpisania do pliku logu</param>
    Public Shared Sub WriteLine(ByVal logFilePath As String, ByVal name As String, ByVal value As String)
        ' Every exception, including a missing HttpContext or an unwritable file, is swallowed, so
        ' a failed write silently loses the line.
        Try
            ' Any path whose second and third characters are not ":\" is taken as relative to the
            ' application root, so "logs\a.log" becomes PhysicalApplicationPath & "logs\a.log".
            If logFilePath > "" AndAlso logFilePath.Length > 2 And Not logFilePath.Substring(1).StartsWith(":\") Then
                Dim _request = HttpContext.Current.Request
                logFilePath = _request.PhysicalApplicationPath & logFilePath
            End If


            Dim _sb As New StringBuilder
            ' Line layout: timestamp, tab, name, three tabs, value, newline.
            _sb.AppendFormat("{0}{1}", Format(Now, "yyyy-MM-dd HH:mm:ss"), Microsoft.VisualBasic.vbTab)
            _sb.AppendFormat("{0}{1}{1}{1}", name, Microsoft.VisualBasic.vbTab)
            _sb.AppendFormat("{0}{1}", value, Environment.NewLine)

            ' Opens the file in append mode and creates it if it does not exist.
            Using _sw As StreamWriter = New StreamWriter(logFilePath, True)
                _sw.Write("")
                _sw.Write(_sb.ToString)
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes one line to the application's log file (autoprov.log in the application root), as WriteLine does.
    ''' </summary>
    Public Shared Sub WriteLog(ByVal name As String, ByVal value As String)
        WriteLine("autoprov.log", name, value)
    End Sub
End Class
