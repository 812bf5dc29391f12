' Converts Excel workbooks to other formats by driving Excel through late-bound COM, and checks a
' file's tail for the "Biff8" marker. Each converter opens the workbook, saves it with a numeric
' file-format code and closes it without saving changes. It then quits Excel once no workbook is
' open, and on any exception it returns False.
Imports System.IO

Public Module Excel


    ''' <summary>
    ''' Проверяет файла Excel это Excel97?
    ''' </summary>
    Public Function IsExcell97(FileName As String) As Boolean
        Dim Buff(1023) As Byte
        Using file As FileStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)
            Dim Len As Long = New FileInfo(FileName).Length
            ' Seeks to 1024 bytes before the end, so the file must be at least 1024 bytes long;
            ' for a 5000-byte file the read covers bytes 3976 to 4999.
            file.Seek(Len - 1024, SeekOrigin.Begin)
            file.Read(Buff, 0, 1024)
        End Using
        Return soldaro.services.IsExcell97(Buff)
    End Function

    Public Function IsExcell97(buff() As Byte) As Boolean
        ' Only the last 1024 bytes are decoded, using the system default code page, so a longer
        ' array is fine but a shorter one throws.
        Dim S As String = System.Text.Encoding.Default.GetString(buff, buff.Length - 1024, 1024)
        Return InStr(S, "Biff8") > 0
    End Function

    ''' <summary>
    ''' Упаковывает xls в xlsx
    ''' </summary>
    Public Function ConvertToXlsx(ByVal file As String) As String
        Dim fInfo As FileInfo = New FileInfo(file)
        ' Replaces only the extension, so C:\in\book.xls becomes C:\in\book.xlsx, and a name
        ' without an extension simply gets .xlsx appended. An empty return means the conversion
        ' failed.
        Dim destFile As String = Mid(fInfo.FullName, 1, fInfo.FullName.Length - fInfo.Extension.Length) & ".xlsx"
        If ConvertToXlsx(file, destFile) Then Return destFile Else Return ""
    End Function

    ''' <summary>
    ''' Упаковывает xls в xlsx
    ''' </summary>
    Public Function ConvertToXlsx(ByVal file As String, ByVal destination As String) As Boolean
        ' Declared outside Try so the Catch block can quit an Excel instance that started before
        ' the error.
        Dim excelApp As Object = Nothing
        Try
            ' This is late-bound COM, so Excel must be installed. Every Excel error is caught
            ' below and turned into False, and the Excel started here is quit.
            excelApp = CreateObject("Excel.Application")
            Dim objBooks As Object
            objBooks = excelApp.Workbooks
            Dim objBook As Object
            objBook = objBooks.Open(file)
            ' With alerts off, SaveAs overwrites an existing destination file without asking.
            excelApp.DisplayAlerts = False
            With objBook
                .SaveAs(destination, 51) ' 51 = xlOpenXMLWorkbook (.xlsx)
                .Close(False)
            End With
            objBooks = Nothing
            objBook = Nothing
            excelApp.DisplayAlerts = True
            ' Excel keeps running while any workbook is still open in this instance.
            If excelApp.Workbooks.Count = 0 Then
                excelApp.Quit()
            End If

            Return True
        Catch ex As Exception
            If excelApp IsNot Nothing Then excelApp.Quit()
            RaiseDebugger(ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Преобразует xls во временный файл формат 56
    ''' </summary>
    Public Function PrepareFile(ByVal FileName As String, Optional ByVal DestFile As String = "") As Boolean

        Dim Info As System.IO.FileInfo = New FileInfo(FileName)

        ' Only a .xls extension, in any letter case, is converted; any other extension returns
        ' False without starting Excel.
        Select Case Info.Extension.ToLower
            Case ".xls"
                ' With no destination given, the workbook is saved back over the source file.
                Dim savedFile As String = IIf(DestFile = "", FileName, DestFile)

                Dim excelApp As Object = Nothing
                Try
                    excelApp = CreateObject("Excel.Application")
                    Dim objBooks As Object = excelApp.Workbooks
                    Dim objBook As Object = objBooks.Open(FileName)

                    excelApp.DisplayAlerts = False
                    With objBook
                        .SaveAs(savedFile, 56) ' 56 = xlExcel8 (< Excel 2007)
                        .Close(False)
                    End With
                    objBooks = Nothing
                    objBook = Nothing
                    excelApp.DisplayAlerts = True
                    If excelApp.Workbooks.Count = 0 Then
                        excelApp.Quit()
                    End If
                    Return True
                Catch ex As Exception
                    If excelApp IsNot Nothing Then excelApp.Quit()
                    RaiseDebugger(ex)
                    Return False
                End Try

            Case Else
                Return False
        End Select
    End Function

End Module
