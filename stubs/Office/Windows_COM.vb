' Stand-ins for the Windows COM objects that the add-in creates with CreateObject, which this
' machine does not have: ADODB.Stream, Scripting.FileSystemObject, MSXML2.ServerXMLHTTP and
' htmlfile. CreateObject finds each class here by its ProgId or its full name.
Imports System.Runtime.InteropServices

Namespace ADODB
    ''' <summary>Reads or writes a text file, in Charset: "Unicode" (UTF-16 LE) unless set.</summary>
    Public Class Stream
        Public Property Charset As String = "Unicode"
        Private Bytes As Byte()

        Public Sub Open()
        End Sub

        Public Sub LoadFromFile(FileName As String)
            Bytes = IO.File.ReadAllBytes(FileName)
        End Sub

        Public Function ReadText() As String
            Using Reader As New IO.StreamReader(New IO.MemoryStream(Bytes), Text.Encoding.GetEncoding(Charset))
                Return Reader.ReadToEnd()
            End Using
        End Function

        ''' <summary>Appends the text in Charset, after its byte order mark when the stream is empty.</summary>
        Public Sub WriteText(Data As String)
            Dim Encoding As Text.Encoding = Text.Encoding.GetEncoding(Charset)
            Bytes = If(Bytes, Encoding.GetPreamble()).Concat(Encoding.GetBytes(Data)).ToArray()
        End Sub

        ''' <summary>Options 2 replaces an existing file; 1, the default, refuses it.</summary>
        Public Sub SaveToFile(FileName As String, Optional Options As Integer = 1)
            If Options <> 2 AndAlso IO.File.Exists(FileName) Then Throw New IO.IOException("File already exists: " & FileName)
            IO.File.WriteAllBytes(FileName, Bytes)
        End Sub

        Public Sub Close()
        End Sub
    End Class
End Namespace

Namespace Scripting
    Public Class FileSystemObject
        ''' <summary>A text file to write: UTF-16 LE with its byte order mark when unicode, else ANSI.</summary>
        Public Function CreateTextFile(FileName As String, Optional Overwrite As Boolean = True, Optional Unicode As Boolean = False) As Object
            If Not Overwrite AndAlso IO.File.Exists(FileName) Then Throw New IO.IOException("File already exists: " & FileName)
            Return New IO.StreamWriter(FileName, False, If(Unicode, Text.Encoding.Unicode, Text.Encoding.Default))
        End Function

        Public Function GetFolder(FolderPath As String) As Folder
            Return New Folder(New IO.DirectoryInfo(FolderPath))
        End Function
    End Class

    Public Class Folder
        Private ReadOnly Directory As IO.DirectoryInfo

        Friend Sub New(Directory As IO.DirectoryInfo)
            Me.Directory = Directory
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Directory.Name
            End Get
        End Property

        Public ReadOnly Property Files As Files
            Get
                Files = New Files()
                Files.AddRange(Directory.GetFiles().Select(Function(f) New File(f)))
            End Get
        End Property

        Public ReadOnly Property SubFolders As Folders
            Get
                SubFolders = New Folders()
                SubFolders.AddRange(Directory.GetDirectories().Select(Function(d) New Folder(d)))
            End Get
        End Property
    End Class

    Public Class Folders
        Inherits List(Of Folder)
    End Class

    Public Class File
        Private ReadOnly Info As IO.FileInfo

        Friend Sub New(Info As IO.FileInfo)
            Me.Info = Info
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Info.Name
            End Get
        End Property
    End Class

    Public Class Files
        Inherits List(Of File)
    End Class
End Namespace

Namespace MSXML
    ''' <summary>A synchronous HTTP request; a failed connection throws, as the real one does.</summary>
    <ProgId("MSXML2.ServerXMLHTTP")>
    Public Class XMLHTTPRequest
        Private Request As Net.HttpWebRequest
        Public ReadOnly Property responseText As String

        Public Sub open(bstrMethod As String, bstrUrl As String, Optional varAsync As Object = Nothing)
            Request = CType(Net.WebRequest.Create(bstrUrl), Net.HttpWebRequest)
            Request.Method = bstrMethod
        End Sub

        Public Sub setRequestHeader(bstrHeader As String, bstrValue As String)
            If bstrHeader = "User-Agent" Then Request.UserAgent = bstrValue Else Request.Headers(bstrHeader) = bstrValue
        End Sub

        Public Sub send(Optional varBody As Object = Nothing)
            Using Response = Request.GetResponse(), Reader As New IO.StreamReader(Response.GetResponseStream(), Text.Encoding.UTF8)
                _responseText = Reader.ReadToEnd()
            End Using
        End Sub
    End Class
End Namespace

''' <summary>An HTML document, parsed by HtmlAgilityPack.</summary>
<ProgId("htmlfile")>
Public Class htmlfile
    Private ReadOnly Html As New Text.StringBuilder
    Private ReadOnly Document As New HtmlAgilityPack.HtmlDocument

    Public Sub Open()
        Html.Clear()
    End Sub

    Public Sub Write(psarray As String)
        Html.Append(psarray)
    End Sub

    Public Sub Close()
        Document.LoadHtml(Html.ToString())
    End Sub

    Public Function getElementsByTagName(v As String) As List(Of HTMLElement)
        Return Document.DocumentNode.Descendants(v).Select(Function(n) New HTMLElement(n)).ToList()
    End Function

    Public Class HTMLElement
        Public ReadOnly className As String
        Public ReadOnly innerText As String

        Friend Sub New(Node As HtmlAgilityPack.HtmlNode)
            className = Node.GetAttributeValue("class", "")
            innerText = HtmlAgilityPack.HtmlEntity.DeEntitize(Node.InnerText)
        End Sub
    End Class
End Class
