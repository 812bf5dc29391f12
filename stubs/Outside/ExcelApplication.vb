' Stand-in for Microsoft Excel's automation object ("Excel.Application"), found by CreateObject
' through its ProgId. It opens a workbook file that exists and holds an Excel signature (OLE2 or
' zip), and SaveAs writes the workbook's content to the new file.
Imports System.Runtime.InteropServices

<ProgId("Excel.Application")>
Public Class ExcelApplication
    Public Property DisplayAlerts As Boolean = True
    Public ReadOnly Property Workbooks As New ExcelWorkbooks

    Public Sub Quit()
        Workbooks.Clear()
    End Sub
End Class

Public Class ExcelWorkbooks
    Inherits List(Of ExcelWorkbook)

    Public Function Open(ByVal fileName As String) As ExcelWorkbook
        Dim data = File.ReadAllBytes(fileName)
        Dim ole2 As Byte() = {&HD0, &HCF, &H11, &HE0}
        Dim zip As Byte() = {&H50, &H4B, 3, 4}
        If data.Length < 4 OrElse Not (data.Take(4).SequenceEqual(ole2) OrElse data.Take(4).SequenceEqual(zip)) Then
            Throw New COMException("Excel cannot open the file '" & Path.GetFileName(fileName) & "' because the file format is not valid.")
        End If
        Dim wb As New ExcelWorkbook(Me, data)
        Add(wb)
        Return wb
    End Function
End Class

Public Class ExcelWorkbook
    Private ReadOnly c_books As ExcelWorkbooks
    Private ReadOnly c_data As Byte()

    Friend Sub New(ByVal books As ExcelWorkbooks, ByVal data As Byte())
        c_books = books
        c_data = data
    End Sub

    Public Sub SaveAs(ByVal fileName As String, ByVal format As Integer)
        File.WriteAllBytes(fileName, c_data)
    End Sub

    Public Sub Close(Optional ByVal saveChanges As Boolean = False)
        c_books.Remove(Me)
    End Sub
End Class
