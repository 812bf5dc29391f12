Imports System.Data.SqlClient

''' <summary>
''' A data reader handed out by Session.ExecuteReader. Close closes the reader and releases the
''' session lock that ExecuteReader took.
''' </summary>
Public Class SessionReader
    Private ReadOnly c_session As Session
    Private ReadOnly c_reader As SqlDataReader

    Friend Sub New(ByVal session As Session, ByVal reader As SqlDataReader)
        c_session = session
        c_reader = reader
    End Sub

    Default Public ReadOnly Property Item(ByVal field As String) As Object
        Get
            Return c_reader(field)
        End Get
    End Property

    Public Function Read() As Boolean
        Return c_reader.Read()
    End Function

    Public ReadOnly Property IsClosed As Boolean
        Get
            Return c_reader.IsClosed
        End Get
    End Property

    Public Sub Close()
        If c_reader.IsClosed Then Exit Sub
        c_reader.Close()
        c_session.Unlock()
    End Sub
End Class
