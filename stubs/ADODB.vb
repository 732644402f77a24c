' Stand-in for ADODB (Microsoft ActiveX Data Objects), which can't be had here: the members
' TelviVik calls, over System.Data.Odbc. Execute reads a query's rows into a client-side recordset
' and runs any other statement.

Imports System.Data.Odbc

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Class Connection
        Private mOdbc As OdbcConnection

        Public Property ConnectionTimeout As Integer = 15
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        ''' <summary>
        ''' UserID, Password and Options are ignored here, unlike ADO, which logs in with UserID and
        ''' Password when they are given; only the connection string and ConnectionTimeout reach
        ''' ODBC.
        ''' </summary>
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            mOdbc = New OdbcConnection(ConnectionString) With {.ConnectionTimeout = ConnectionTimeout}
            mOdbc.Open()
        End Sub

        ''' <summary>0 closed, 1 open (adStateClosed, adStateOpen).</summary>
        Public ReadOnly Property State As Integer
            Get
                Return If(mOdbc IsNot Nothing AndAlso mOdbc.State = System.Data.ConnectionState.Open, 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' This stub always reads every row into memory and ignores CursorLocation and Options,
        ''' whereas ADO opens a server-side cursor by default (adUseServer).
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Using cmd As New OdbcCommand(CommandText, mOdbc), reader As OdbcDataReader = cmd.ExecuteReader()
                Dim rs As New RecordsetClass
                If reader.FieldCount > 0 Then rs.Load(reader)
                RecordsAffected = reader.RecordsAffected
                Return rs
            End Using
        End Function

        Public Sub Close()
            mOdbc.Close()
            mOdbc = Nothing
        End Sub
    End Class

    Public Class Recordset
        Private mNames As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private mRows As New List(Of Object())
        Private mPos As Integer
        Private mOpen As Boolean

        Friend Sub Load(ByVal reader As OdbcDataReader)
            For i As Integer = 0 To reader.FieldCount - 1
                If Not mNames.ContainsKey(reader.GetName(i)) Then mNames.Add(reader.GetName(i), i)
            Next
            While reader.Read()
                Dim row(reader.FieldCount - 1) As Object
                reader.GetValues(row)
                mRows.Add(row)
            End While
            mOpen = True
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return mPos >= mRows.Count
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            mPos += 1
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Friend Function Value(ByVal name As String) As Object
            If Not mNames.ContainsKey(name) Then Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & name)
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Return mRows(mPos)(mNames(name))
        End Function

        ''' <summary>1 while open with rows read (adStateOpen), else 0.</summary>
        Public ReadOnly Property State As Integer
            Get
                Return If(mOpen, 1, 0)
            End Get
        End Property

        Public Sub Close()
            mOpen = False
            mRows.Clear()
        End Sub
    End Class

    Public Class RecordsetClass
        Inherits Recordset
    End Class

    Public Class Fields
        Private ReadOnly mRs As Recordset

        Friend Sub New(ByVal rs As Recordset)
            mRs = rs
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As String) As Field
            Get
                Return New Field(mRs.Value(Index))
            End Get
        End Property
    End Class

    Public Class Field
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
