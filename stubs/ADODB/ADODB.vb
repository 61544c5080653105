' Stand-in for the ADO COM library (ADODB): only the members the support server calls.
' The work is handed to System.Data.Odbc, so a connection string is an ODBC one,
' e.g. "Driver=SQLite3;Database=/path/file.db". A NULL field gives DBNull, as ADO does.
Imports System.Data.Odbc

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
    End Enum

    Public Class Connection
        Public ConnectionString As String = ""
        Public ConnectionTimeout As Integer = 15
        Public CommandTimeout As Integer = 30
        Friend Odbc As OdbcConnection

        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If ConnectionString > "" Then Me.ConnectionString = ConnectionString
            Odbc = New OdbcConnection(Me.ConnectionString)
            Odbc.ConnectionTimeout = ConnectionTimeout
            Odbc.Open()
        End Sub

        Public Sub Close()
            If Odbc IsNot Nothing Then Odbc.Close()
            Odbc = Nothing
        End Sub
    End Class

    Public Class Field
        Public Name As String
        Public Value As Object
    End Class

    ''' <summary>
    ''' A field is reached only by position here, unlike ADO's Fields, which also takes a field
    ''' name.
    ''' </summary>
    Public Class Fields
        Inherits List(Of Field)
    End Class

    Public Class Recordset
        Public CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public EOF As Boolean = True
        Public Fields As New Fields
        Private Reader As OdbcDataReader

        ''' <summary>
        ''' CursorType, LockType and CursorLocation are ignored here, so rows are always read
        ''' forward only. ADO uses them to choose the cursor.
        ''' </summary>
        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly)
            If ActiveConnection.Odbc Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Dim Cmd As New OdbcCommand(Source, ActiveConnection.Odbc)
            Cmd.CommandTimeout = ActiveConnection.CommandTimeout
            Reader = Cmd.ExecuteReader()
            MoveNext()
        End Sub

        Public Sub MoveNext()
            EOF = Reader.FieldCount = 0 OrElse Not Reader.Read()
            Fields = New Fields
            If EOF Then Exit Sub
            For i As Integer = 0 To Reader.FieldCount - 1
                Fields.Add(New Field With {.Name = Reader.GetName(i), .Value = Reader.GetValue(i)})
            Next
        End Sub

        Public Sub Close()
            If Reader IsNot Nothing Then Reader.Close()
            Reader = Nothing
            EOF = True
        End Sub
    End Class

End Namespace
