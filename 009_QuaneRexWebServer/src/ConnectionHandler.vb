Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' Serves one accepted socket: it reads a single request, writes its replies, and closes the socket
''' whatever happens.
''' </summary>
Public Class ConnectionHandler

#Region "Members"

    ''' <summary>
    ''' Private window message &amp;H802 (2050), above the range used by system messages. The window
    ''' behind Server.Hwnd must handle it as a page-update request.
    ''' </summary>
    Const UM_REQ_PAGE_UPDATE As Integer = &H800 + 2

    Const START_PARAMS As String = "?"
    Const PARAM_SEPARATOR As String = "#"

    Private Sock As Socket
    Private Server As WebServer

#End Region


#Region "Class Constructor"

    Sub New(ByVal S As Socket, ByVal WS As WebServer)
        Sock = S
        Server = WS
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Only the text after the last dot counts, so "a.b.PNG" gives "png". A name with no dot, or
    ''' one ending in a dot such as "page.", gives "". Callers treat "" as a type they do not serve.
    ''' </summary>
    Function GetMimeType(ByVal filename As String) As String
        ' возвращает MIME-тип для файла, основываясь на его расширении
        Dim ext As String
        ' InStr is 1-based and returns 0 when the dot is absent, so this requires a dot that is
        ' not the last character.
        If InStr(filename, ".") > 0 And _
           InStr(filename, ".") < Len(filename) Then
            ext = Mid(filename, InStrRev(filename, ".") + 1)
        Else ' файл без расширения
            ext = "" ' задаем неопределенный тип
        End If

        ext = LCase(ext)

        Select Case ext
            Case "htm"
                Return "text/html"
            Case "js"
                Return "text/html"
            Case "html"
                Return "text/html"
            Case "txt"
                Return "text/html"
            Case "jpg"
                Return "image/jpeg"
            Case "jpeg"
                Return "image/jpeg"
            Case "gif"
                Return "image/gif"
            Case "png"
                Return "image/png"
            Case Else
                ' в случае неуказанных расширений
                ' вернем пустой тип
                Return ""
        End Select
    End Function


    ' отправка массива байтов из Data в браузер
    Private Sub SendToBrowser(ByVal Data() As Byte)
        ' проверяем Sock.Connected прежде чем отослать Data() или строку
        If Sock.Connected Then
            Dim iBytes As Integer
            iBytes = Sock.Send(Data, Data.Length, 0)
            If iBytes <> -1 Then

            End If
        End If
    End Sub


    '  перегруженная версия SendToBrowser(Data As String).
    Private Sub SendToBrowser(ByVal Data As String)
        ' из строки Data в байтовый массив и вызываем SendToBrowser()

        SendToBrowser(System.Text.Encoding.UTF8.GetBytes(Data))
    End Sub

    ''' <summary>
    ''' StatusCode must start with a space: " 200 OK" after "HTTP/1.1" gives "HTTP/1.1 200 OK".
    ''' TotBytes must equal the exact byte count of the body sent afterwards.
    ''' </summary>
    Private Sub SendHeader(ByVal HttpVersion As String, ByVal MIMEHeader As String, ByVal TotBytes As Integer, ByVal StatusCode As String)
        Dim sBuffer As New StringBuilder(256)

        ' если MIME-тип передан не был, присваиваем стандартный
        If MIMEHeader.Length = 0 Then
            MIMEHeader = "text/html"
        End If

        ' доплняем HTTP-заголовок и отправляем его в браузер
        sBuffer.Append(HttpVersion)
        sBuffer.Append(StatusCode)
        sBuffer.Append(ControlChars.CrLf)
        sBuffer.Append("Server: Pronto Web Server")
        sBuffer.Append(ControlChars.CrLf)
        sBuffer.Append("Content-Type: ")
        sBuffer.Append(MIMEHeader)
        sBuffer.Append(ControlChars.CrLf)
        sBuffer.Append("Cache-Control: max-age=0")
        sBuffer.Append(ControlChars.CrLf)
        sBuffer.Append("Accept-Ranges: bytes")
        sBuffer.Append(ControlChars.CrLf)
        sBuffer.Append("Content-Length: ")
        sBuffer.Append(TotBytes.ToString())
        sBuffer.Append(ControlChars.CrLf)
        ' The empty line ends the header block, and the body follows directly.
        sBuffer.Append(ControlChars.CrLf)

        Dim headerAsString As String = sBuffer.ToString

        ' переводим строку в массив байтовой последовательности
        Dim headerAsBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(headerAsString)

        ' отправляем HTTP-заголовок
        SendToBrowser(headerAsBytes)
    End Sub

    Private Function GetRequest(ByVal response As String) As String()
        Dim data As String()

        If response.Contains(START_PARAMS) Then
            data(0) = response.Substring(0, response.IndexOf(START_PARAMS))
            response = response.Substring(response.IndexOf(START_PARAMS), response.Length)
            Dim parts As String() = response.Split(PARAM_SEPARATOR)
            For i As Integer = 0 To parts.Length
                data(i + 1) = parts(i)
            Next
        Else
            ' the rest of the command is the page     
            data(0) = response.Substring(0, response.IndexOf(" "))
        End If

        Return data
    End Function

    Public Sub HandleConnection()
        Dim HttpVersion As String
        Dim isParams As Boolean

        Dim iStartPos As Integer
        Dim sRequest As String
        Dim sDirName As String
        Dim sPhysicalFilePath As String = ""
        Dim sErrorMessage As String
        Dim sResponse As String

        ' The whole request runs in one Try. Any failure is swallowed and the Finally still closes
        ' the socket, for example when a request without "HTTP" makes Substring throw.
        Try
            ' для обработки входящих данных из соединения используется буфер
            Dim bReceive() As Byte = New Byte(1023) {}

            ' читаем в буфер запрос от браузера
            Dim iRecv As Integer = Sock.Receive(bReceive, bReceive.Length, 0)

            ' Convert Byte Array to String
            Dim sBuffer As String = System.Text.Encoding.ASCII.GetString(bReceive, 0, bReceive.Length)

            ' линия запроса - те символы, которые находятся до
            ' последовательности возврата строки CrLf, для использования
            ' только ее далее
            iStartPos = sBuffer.IndexOf("HTTP")

            ' получаем HTTP-протокол
            HttpVersion = sBuffer.Substring(iStartPos, 8)

            ' является ли ресурс скриптом
            isParams = sBuffer.Contains(START_PARAMS)

            ' The method is taken from the first three characters only, upper-cased, so "get /x"
            ' also counts as GET.
            Dim RequestType As String = Mid(UCase(sBuffer), 1, 3)
            ' определяем, обрабатывать ли GET или HEAD запрос,
            ' Get returns extra data in body, HEAD does not
            ' HEAD Same Request as GET with no data in body
            '
            ' Using GET and including parameters we can ask page what data we want.
            ' Support for parms for create REST service
            Select Case RequestType
                Case "GET"
                    ' Nothing means the request line has no "?", and the request is then served as
                    ' a file.
                    Dim parms As String() = GetParams(sBuffer.Substring(0, iStartPos))
                    ' no parameters all page update
                    If parms Is Nothing Then

                        ' update data
                        '
                        ' full page update asked
                        ' update data and browser code will send to refresh page
                        Dim m As Message = Message.Create(Server.Hwnd, UM_REQ_PAGE_UPDATE, IntPtr.Zero, IntPtr.Zero)
                        ' SendMessage waits until the window procedure has handled the message, so
                        ' the update has finished before the file below is read.
                        MessageWindow.SendMessage(m)

                        ' документ запрашивается после знака "/"
                        Dim slashPos As Integer = sBuffer.IndexOf("/")

                        ' находится последний в линии запроса пробел
                        Dim iEndPos As Integer = sBuffer.IndexOf(" ", slashPos)

                        ' извлекаем запрашиваемое имя документа
                        sRequest = sBuffer.Substring(slashPos + 1, iEndPos - slashPos - 1)

                        ' преобразуем символы "\" в символы "/"
                        sRequest = sRequest.Replace("\"c, "/"c)

                        ' определяем полную позицию имени запрашиваемого файла
                        ' по его локальному пути и сохраняем значения
                        Dim sPathXcape As Integer = sRequest.LastIndexOf("/")
                        ' For "GET /img/a.png HTTP/1.1" this gives sRequest "img/a.png", sDirName
                        ' "img" and sResponse "a.png". A request for "/" leaves both parts empty.
                        If sPathXcape <> -1 Then
                            sDirName = sRequest.Substring(0, sPathXcape)

                            ' sResponse - запрашиваемое имя файла
                            sResponse = sRequest.Substring(sPathXcape + 1)
                        Else ' запрос обращен к директории
                            sDirName = ""
                            sResponse = sRequest
                        End If

                        ' the requested file must stay inside the web root
                        Dim isInsideRoot As Boolean = IsInsideWebRoot(sDirName, sResponse)

                        ' identify the physical path to the file to serve
                        sPhysicalFilePath = IO.Path.Combine(Server.DynamicWebRoot, sDirName)

                        ' Only the bare "/" request is served from StaticWebRoot with the default
                        ' page. Every other path resolves under DynamicWebRoot.
                        If sResponse.Length = 0 AndAlso sDirName.Length = 0 Then
                            sPhysicalFilePath = IO.Path.Combine(Server.StaticWebRoot, sDirName)
                            sResponse = Server.DefaultPage
                        End If
                        sPhysicalFilePath = IO.Path.Combine(sPhysicalFilePath, sResponse)

                        ' check file exists
                        Dim sMIMEType As String = GetMimeType(sResponse)
                        ' An unknown extension sends no header and no body. The client sees only
                        ' the connection closing.
                        If sMIMEType <> "" Then
                            ' A path that fails the root check gets the same 404 as a missing
                            ' file.
                            If isInsideRoot AndAlso System.IO.File.Exists(sPhysicalFilePath) Then

                                ' Возвращаемый файл существует.
                                ' Открываем этот файл
                                Dim iTotBytes As Integer
                                Dim bytes() As Byte

                                ' The file is read under WebPageLock, so other code taking the
                                ' same lock cannot run during the read.
                                SyncLock Server.WebPageLock
                                    ' A file longer than Integer.MaxValue makes CInt throw. The
                                    ' outer Catch then drops the request without a reply.
                                    Dim fs As New FileStream(sPhysicalFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)

                                    'задаем размер массива bytes в соответствии с размером  файла, 
                                    'открытого в FileStream 
                                    iTotBytes = CInt(fs.Length)

                                    ReDim bytes((iTotBytes) - 1)

                                    ' читаем содержимое файла в байтовый массив,
                                    ' сначала задаем переменной reader тип BinaryReader
                                    ' для открытого файла изображения
                                    Dim reader As New BinaryReader(fs)

                                    'читаем файл в bytes
                                    bytes = reader.ReadBytes(iTotBytes)

                                    ' close the stream and reader
                                    reader.Close()
                                    fs.Close()
                                End SyncLock

                                ' отправляем HTML-заголовок в браузер
                                SendHeader(HttpVersion, sMIMEType, iTotBytes, " 200 OK")

                                ' отправляем файл в браузер
                                SendToBrowser(bytes)

                            Else
                                ' файл не обнаружен, генерим 404-ю ошибку, текст которой записываем в сообщение
                                ' для вывода в браузер, а обще тело сообщения состоит из заголовка HTTP
                                '  с последующим сообщением об ошибке
                                sErrorMessage = "<H2>404 Error! Page does not exist...</H2>"
                                ' The message is plain ASCII, so its character count equals the
                                ' UTF-8 byte count sent as Content-Length.
                                SendHeader(HttpVersion, "", sErrorMessage.Length, " 404 Not Found")

                                ' отправляем в браузер сообщение об ошибке
                                SendToBrowser(sErrorMessage)
                            End If
                        Else
                            ' file type has not been defined, nothing is sent
                        End If

                        ' parames have been requested.    Take the action requested and the data and update the smart device

                    Else
                        ' parms.    Identify all of the device parameters that we want to change.
                        For Each p As String In parms
                            ' Contains is used because the first parameter still carries its
                            ' leading "?", as in "?brailleData". Each matching parameter writes
                            ' its own header and body to the same socket.
                            If p.Contains("brailleData") Then
                                SendDataToBrowser(HttpVersion, Server.UpdateBrailleData)
                                isParams = False
                            ElseIf p.Contains("deviceData") Then
                                SendDataToBrowser(HttpVersion, Server.UpdateDeviceData)
                                isParams = False
                            End If
                        Next
                        If isParams = False Then

                        Else
                            '  GetDeviceData
                            ' update data
                            ' we need to update some data for the smart device and client.
                            Dim dataAsBytes As Byte()
                            ' Only building and encoding the string happens under the lock.
                            ' Sending happens outside it, so a slow client does not hold
                            ' WebPageLock.
                            SyncLock Server.WebPageLock
                                dataAsBytes = StrToByteArray(Server.UpdateBrailleData)
                            End SyncLock
                            ' return OK with the data to the webrequest
                            SendHeader(HttpVersion, "", dataAsBytes.Length, " 200 OK")
                            SendToBrowser(dataAsBytes)

                        End If
                    End If

                Case "HEAD"

                    ' HEAD Request

                    ' identify requested data
                    ' Server Returns JSON code of data that has changed
                    ' Same Functionality as Get command without returning same data to browser.
                    '
                    ' Headers are returned to client Browser
                    ' identify
                Case "TRACE"
                    ' TRACE Request
                Case "OPTIONS"

                    'OPTIONS Request


                Case "POST"
                    ' URL Encoded Request
                    ' Multpart Form Request
                Case "PUT"
                    ' Request
                Case "DELETE"
                    'DELETE Request
                Case "CONNECT"
                    ' Reserved
                Case "PATCH"
                    ' Reserved
                Case "TACK"
                    ' Used in WebDAV Extension
                Case "DEBUG"
                    ' Reserved ?? Seen in Apply and Android in service method.


            End Select

        Catch e As Exception
            ' no exception handling at the moment.
        Finally

            ' The socket is closed on every path, so each connection carries exactly one request.
            Sock.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the path could leave the web root. Rooted parts are refused because
    ''' Path.Combine discards everything before a rooted argument.
    ''' </summary>
    Private Function IsInsideWebRoot(ByVal dirName As String, ByVal fileName As String) As Boolean
        ' a rooted part would replace the web root in Path.Combine
        If IO.Path.IsPathRooted(dirName) OrElse IO.Path.IsPathRooted(fileName) Then
            Return False
        End If
        For Each segment As String In (dirName & "/" & fileName).Split(New Char() {"/"c, "\"c})
            Dim s As String = segment.Trim()
            ' Refuses any segment of two or more characters made only of dots after trimming, such
            ' as "..", "..." or " .. ". A single "." passes, and so does the empty segment left by
            ' an empty dirName.
            If s.Length >= 2 AndAlso s.Trim("."c).Length = 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the text from the first "?" up to the next space, split on "&amp;", with the first
    ''' element keeping the "?". "GET /?brailleData&amp;deviceData HTTP/1.1" gives {"?brailleData",
    ''' "deviceData"}. Without a "?" the result is Nothing.
    ''' </summary>
    Private Function GetParams(ByVal subjectString As String) As String()
        Dim pparams As String() = Nothing
        Dim isValid As Boolean = False

        Try
            Dim m As Match

            m = Regex.Match(subjectString, "((?:\?))+(?<params>(?:[^ ])+)")

            If m.Length > 0 Then
                pparams = Regex.Split(m.Value, "&")
                isValid = True
            End If
        Catch ex As ArgumentException
            ' Syntax error in the regular expression
        End Try

        If isValid Then
            Return pparams
        Else
            ' text is missing
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Reverses the characters of each space-separated word that contains Hebrew or Arabic, and
    ''' keeps the word order. The result always begins with a space, and an empty text gives " ".
    ''' </summary>
    Private Function RightToLeftForOldAndroid(ByVal text As String)
        Dim result As String = String.Empty


        For Each word As String In text.Split(" ")


            If (ContainsHebArabText(word)) Then


                word = CStr(ReverseText(word))
            End If


            result += " " + word
        Next


        Return result
    End Function

    Private Function ContainsHebArabText(ByVal word As String) As Boolean


        ' Hebrew chars = 1425-1524
        ' Arab Chars = 1528-1790 
        For Each c As Char In word


            ' 1425 to 1524 is U+0591 to U+05F4, and 1528 to 1790 is U+05F8 to U+06FE.
            If (AscW(c) >= 1425 And AscW(c) <= 1524) _
            Or (AscW(c) >= 1528 And AscW(c) <= 1790) Then


                Return True
            End If
        Next


        Return False
    End Function

    ''' <summary>
    ''' Reverses by UTF-16 code unit, so "abc" gives "cba".
    ''' </summary>
    Private Function ReverseText(ByVal text As String)
        Dim reversed As String = String.Empty


        For i As Integer = text.Length - 1 To 0 Step -1
            reversed += text(i)
        Next


        Return reversed
    End Function
    ''' <summary>
    ''' The default MIME type, text/html, applies here. Content-Length is the UTF-8 byte count, not
    ''' the character count.
    ''' </summary>
    Private Sub SendDataToBrowser(ByVal httpVersion As String, ByVal data As String)
        ' send the data to the web browser in a JSON
        Dim bytesToSend As Byte()
        SyncLock Server.WebPageLock
            bytesToSend = StrToByteArray(data)
        End SyncLock
        SendHeader(httpVersion, "", bytesToSend.Length, " 200 OK")
        SendToBrowser(bytesToSend)
    End Sub

    ''' <summary>
    ''' Produces UTF-8 without a byte-order mark, so the array length matches the body actually
    ''' sent.
    ''' </summary>
    Public Function StrToByteArray(ByVal str As String) As Byte()
        ' create array of bytes from the string
        Dim encoding As New System.Text.UTF8Encoding()
        Return encoding.GetBytes(str)
    End Function

#End Region


End Class
