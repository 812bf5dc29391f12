' Stand-in for Crystal Reports (CrystalDecisions.*), a report renderer: it loads an existing report
' file, keeps the logon and the parameter values, exports a small PDF that names them, and its
' viewer control shows the same text.
Namespace CrystalDecisions.Shared
    Public Enum OpenReportMethod
        OpenReportByDefault
        OpenReportByTempCopy
    End Enum

    Public Enum ExportFormatType
        PortableDocFormat = 5
    End Enum

    Public Enum ConnectionInfoType
        CRQE
        SQL
    End Enum

    Public Class ConnectionInfo
        Public Property AllowCustomConnection As Boolean
        Public Property Type As ConnectionInfoType
        Public Property DatabaseName As String = ""
        Public Property Password As String = ""
        Public Property UserID As String = ""
        Public Property ServerName As String = ""
    End Class

    Public Class TableLogOnInfo
        Public ReadOnly Property ConnectionInfo As New ConnectionInfo
    End Class
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class Table
        Public Property LogOnInfo As CrystalDecisions.Shared.TableLogOnInfo
        Public Sub ApplyLogOnInfo(ByVal info As CrystalDecisions.Shared.TableLogOnInfo)
            LogOnInfo = info
        End Sub
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New List(Of Table)
    End Class

    Public Class ReportDocument
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property Subreports As New List(Of ReportDocument)
        Public ReadOnly Property FileName As String = ""
        ''' <summary>
        ''' SetDatabaseLogon only stores its values here and applies them to no table. In Crystal
        ''' Reports it sets the logon of the report's tables.
        ''' </summary>
        Public ReadOnly Property Logon As New CrystalDecisions.Shared.ConnectionInfo
        Public ReadOnly Property Parameters As New Dictionary(Of String, Object)

        Public Sub Load(ByVal filename As String, Optional ByVal method As CrystalDecisions.Shared.OpenReportMethod = CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
            If Not File.Exists(filename) Then Throw New FileNotFoundException("Report file not found", filename)
            _FileName = filename
            ' Here every load adds exactly one empty Table and leaves Subreports empty. Crystal
            ' Reports fills both from the report file.
            Database.Tables.Add(New Table)
        End Sub

        Public Sub SetDatabaseLogon(ByVal user As String, ByVal password As String, ByVal server As String, ByVal database As String)
            With Logon
                .UserID = user : .Password = password : .ServerName = server : .DatabaseName = database
            End With
        End Sub

        ''' <summary>
        ''' This stub accepts any parameter name and only requires a loaded file, whereas Crystal
        ''' Reports rejects a name the report does not define.
        ''' </summary>
        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object)
            If FileName = "" Then Throw New InvalidOperationException("Report is not loaded")
            Parameters(name) = value
        End Sub

        ''' <summary>The lines the viewer shows and the PDF prints.</summary>
        Public Function Describe() As List(Of String)
            Dim lines As New List(Of String) From {
                "Report: " & Path.GetFileName(FileName),
                "Server: " & Logon.ServerName & ", database: " & Logon.DatabaseName & ", user: " & Logon.UserID}
            For Each p In Parameters
                lines.Add(p.Key & " = " & Convert.ToString(p.Value))
            Next
            Return lines
        End Function

        ''' <summary>
        ''' The format argument is ignored here, so every call returns the same one-page PDF.
        ''' Crystal Reports exports in the format asked for.
        ''' </summary>
        Public Function ExportToStream(ByVal format As CrystalDecisions.Shared.ExportFormatType) As Stream
            Dim body As New Text.StringBuilder("BT /F1 12 Tf 50 800 Td 16 TL")
            For Each line In Describe()
                body.Append(" (" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
            Next
            body.Append(" ET")
            Dim content = body.ToString
            Dim objects() As String = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 5 0 R >> >> /Contents 4 0 R >>",
                "<< /Length " & Text.Encoding.GetEncoding(1252).GetByteCount(content) & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"}
            Dim pdf As New Text.StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            Dim enc = Text.Encoding.GetEncoding(1252)
            For i = 0 To objects.Length - 1
                offsets.Add(enc.GetByteCount(pdf.ToString))
                pdf.Append((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref = enc.GetByteCount(pdf.ToString)
            pdf.Append("xref" & vbLf & "0 " & (objects.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                pdf.Append(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer << /Size " & (objects.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF")
            Return New MemoryStream(enc.GetBytes(pdf.ToString))
        End Function
    End Class
End Namespace

Namespace CrystalDecisions.Windows.Forms
    ''' <summary>Shows the report's lines.</summary>
    Public Class CrystalReportViewer
        Inherits TextBox
        Private c_source As Object

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = ScrollBars.Both
        End Sub

        Public Property ReportSource As Object
            Get
                Return c_source
            End Get
            Set(value As Object)
                c_source = value
                Dim rd = TryCast(value, CrystalDecisions.CrystalReports.Engine.ReportDocument)
                Text = If(rd Is Nothing, "", String.Join(vbCrLf, rd.Describe()))
            End Set
        End Property
    End Class
End Namespace
