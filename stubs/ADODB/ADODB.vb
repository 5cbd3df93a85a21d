' Stand-in for Microsoft's ADODB COM library, which cannot be had here: only the members that the
' programs call. It hands the work on to System.Data.Odbc, so the ODBC connection string that the
' programs build from db.ini reaches the database through unixODBC and its driver. Every statement
' reads all of its rows at once, as ADO's client-side cursor does; a NULL column reads as DBNull.
Imports System.Collections.Generic
Imports System.Data.Odbc

Public Enum CursorLocationEnum
    adUseServer = 2
    adUseClient = 3
End Enum

Public Class Connection
    Public Property ConnectionString As String = ""
    Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
    Friend odbc As OdbcConnection

    Public Sub Open()
        odbc = New OdbcConnection(ConnectionString)
        odbc.Open()
    End Sub

    ''' <summary>Runs one statement; RecordsAffected and Options are taken as ADO takes them.</summary>
    Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
        Return Run(CommandText, Nothing)
    End Function

    Friend Function Run(ByVal sql As String, ByVal values As Object()) As Recordset
        Using cmd As New OdbcCommand(sql, odbc)
            If values IsNot Nothing Then
                For Each v As Object In values
                    cmd.Parameters.AddWithValue("?", v)
                Next
            End If
            Dim rs As New Recordset()
            Using reader As OdbcDataReader = cmd.ExecuteReader()
                For i As Integer = 0 To reader.FieldCount - 1
                    rs.names.Add(reader.GetName(i))
                Next
                Do While reader.Read()
                    Dim cells(reader.FieldCount - 1) As Object
                    reader.GetValues(cells)
                    rs.rows.Add(cells)
                Loop
            End Using
            Return rs
        End Using
    End Function

    Public Sub Close()
        odbc.Close()
    End Sub
End Class

''' <summary>A statement with ? placeholders whose values are handed to Execute, as in ADO.</summary>
Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandText As String = ""

    Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Parameters As Object() = Nothing, Optional ByVal Options As Integer = -1) As Recordset
        Return ActiveConnection.Run(CommandText, Parameters)
    End Function
End Class

Public Class Recordset
    Friend ReadOnly names As New List(Of String)
    Friend ReadOnly rows As New List(Of Object())
    Private row As Integer = 0

    Public ReadOnly Property EOF As Boolean
        Get
            Return row >= rows.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return rows.Count
        End Get
    End Property

    Public Sub MoveNext()
        row = row + 1
    End Sub

    ''' <summary>The current row's column, by name or by number.</summary>
    Public ReadOnly Property Fields(ByVal index As Object) As Field
        Get
            If TypeOf index Is String Then
                Dim name As String = CStr(index)
                index = names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            End If
            Return New Field(rows(row)(CInt(index)))
        End Get
    End Property
End Class

Public Class Field
    Public ReadOnly Value As Object

    Friend Sub New(ByVal v As Object)
        Value = v
    End Sub
End Class
