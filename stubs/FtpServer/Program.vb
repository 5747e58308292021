' Stand-in for the hospital's IIS FTP server, which holds the uploaded signature images.
' It serves one folder, read-only, on 127.0.0.1, answering what FtpWebRequest sends for
' ListDirectoryDetails, and lists a folder's files in the MS-DOS style of IIS:
'   12-16-26  01:23PM                 1234 sign.png
' Usage: FtpServer <folder> <port>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program
    Private Root As String

    Sub Main(args As String())
        Root = Path.GetFullPath(args(0))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(1)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Task.Run(Sub() Serve(client))
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim reader As New StreamReader(client.GetStream(), Encoding.ASCII)
            Dim writer As New StreamWriter(client.GetStream(), Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim current As String = "/"
            Dim passive As TcpListener = Nothing
            writer.WriteLine("220 Microsoft FTP Service")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Console.WriteLine(line)
                Dim command As String = line.Split(" "c)(0).ToUpperInvariant()
                Dim argument As String = line.Substring(command.Length).Trim()
                Select Case command
                    Case "USER"
                        writer.WriteLine("331 Password required")
                    ' Any password is accepted here, and USER gets no check either; the IIS FTP
                    ' service checks the credentials and answers 530 to a login it refuses.
                    Case "PASS"
                        writer.WriteLine("230 User logged in.")
                    Case "PWD"
                        writer.WriteLine("257 """ & current & """ is current directory.")
                    Case "CWD"
                        Dim folder As String = Combine(current, argument)
                        If Directory.Exists(LocalPath(folder)) Then
                            current = folder
                            writer.WriteLine("250 CWD command successful.")
                        Else
                            writer.WriteLine("550 The system cannot find the file specified.")
                        End If
                    Case "TYPE"
                        writer.WriteLine("200 Type set.")
                    Case "PASV", "EPSV"
                        passive = New TcpListener(IPAddress.Loopback, 0)
                        passive.Start()
                        Dim port As Integer = CType(passive.LocalEndpoint, IPEndPoint).Port
                        If command = "PASV" Then
                            writer.WriteLine("227 Entering Passive Mode (127,0,0,1," & (port \ 256) & "," & (port Mod 256) & ").")
                        Else
                            writer.WriteLine("229 Entering Extended Passive Mode (|||" & port & "|)")
                        End If
                    Case "LIST"
                        Dim folder As String = LocalPath(Combine(current, argument))
                        If passive Is Nothing Then
                            writer.WriteLine("425 Use PASV first.")
                        ElseIf Not Directory.Exists(folder) Then
                            writer.WriteLine("550 The system cannot find the file specified.")
                        Else
                            writer.WriteLine("125 Data connection already open; Transfer starting.")
                            Using data As TcpClient = passive.AcceptTcpClient()
                                Dim listing As New StringBuilder
                                For Each file As FileInfo In New DirectoryInfo(folder).GetFiles()
                                    listing.Append(file.LastWriteTime.ToString("MM-dd-yy  hh:mmtt", Globalization.CultureInfo.InvariantCulture))
                                    listing.Append(file.Length.ToString().PadLeft(21)).Append(" "c).Append(file.Name).Append(vbCrLf)
                                Next
                                Dim bytes As Byte() = Encoding.UTF8.GetBytes(listing.ToString())
                                data.GetStream().Write(bytes, 0, bytes.Length)
                            End Using
                            writer.WriteLine("226 Transfer complete.")
                        End If
                        If passive IsNot Nothing Then passive.Stop()
                        passive = Nothing
                    Case "QUIT"
                        writer.WriteLine("221 Goodbye.")
                        Exit Do
                    ' Only the commands above are served; RETR, STOR and the rest get 502 here,
                    ' where the IIS FTP service carries them out.
                    Case Else
                        writer.WriteLine("502 Command not implemented.")
                End Select
            Loop
        End Using
    End Sub

    ' The FTP path of argument (absolute, or relative to the current folder), without a trailing slash.
    Private Function Combine(current As String, argument As String) As String
        Dim combined As String = If(argument.StartsWith("/"), argument, current.TrimEnd("/"c) & "/" & argument)
        Return "/" & combined.Trim("/"c)
    End Function

    ' The folder on disk that an FTP path names.
    Private Function LocalPath(ftpPath As String) As String
        Return Path.Combine(Root, ftpPath.TrimStart("/"c))
    End Function
End Module
