' Replacement for ADODB, the COM data library, which can't be had here: a Connection and a
' Recordset with the members that the control calls (and Open for hosts), handing on to Npgsql.

Namespace ADODB

    Public Class Connection
        Private mConnection As NpgsqlConnection

        Public Sub Open(ByVal ConnectionString As String)
            mConnection = New NpgsqlConnection(ConnectionString)
            mConnection.Open()
        End Sub

        ''' <summary>
        ''' Runs the statement and reads all its rows at once, so that several recordsets can
        ''' live together on one connection. A failing statement throws the provider's error.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByVal RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Using command As New NpgsqlCommand(CommandText, mConnection), reader As NpgsqlDataReader = command.ExecuteReader()
                Execute = New Recordset(reader)
            End Using
        End Function
    End Class

    Public Class Recordset
        Private ReadOnly mOrdinals As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mRows As New List(Of Object())
        Private mPosition As Integer

        Friend Sub New(ByVal reader As NpgsqlDataReader)
            For i As Integer = 0 To reader.FieldCount - 1
                mOrdinals(reader.GetName(i)) = i
            Next
            Do While reader.Read()
                Dim values(reader.FieldCount - 1) As Object
                reader.GetValues(values)
                mRows.Add(values)
            Loop
        End Sub

        Public ReadOnly Property EOF() As Boolean
            Get
                EOF = mPosition >= mRows.Count
            End Get
        End Property

        Public Sub MoveNext()
            mPosition = mPosition + 1
        End Sub

        ''' <summary>The field of the current row; the name's case is ignored.</summary>
        Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Fields = New Field(mRows(mPosition)(mOrdinals(Name)))
            End Get
        End Property
    End Class

    Public Class Field
        ''' <summary>DBNull for a database Null.</summary>
        Public ReadOnly Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
