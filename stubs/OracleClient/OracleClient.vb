' Stand-in for Oracle's client (System.Data.OracleClient), with only the members that CamSapIFace and
' CamSapSimulation call. It hands the work on to MariaDB through MySqlConnector and keeps what the
' programs rely on from Oracle: ":name" placeholders bound by name, values converted by their
' OracleType, DATE values at whole seconds, several readers open at once on one connection and
' commands running inside the connection's open transaction.
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace System.Data.OracleClient

    ''' <summary>
    ''' Only six members of System.Data.OracleClient's OracleType are here; any other type name used
    ''' against this stub will not compile.
    ''' </summary>
    Public Enum OracleType
        [Byte]
        DateTime
        [Double]
        Int16
        Int32
        VarChar
    End Enum

    Public Class OracleConnection
        Friend ReadOnly Inner As New MySqlConnection
        Friend OpenTransaction As OracleTransaction

        Public Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(ByVal value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction(ByVal il As IsolationLevel) As OracleTransaction
            OpenTransaction = New OracleTransaction(Me, Inner.BeginTransaction(il))
            Return OpenTransaction
        End Function
    End Class

    Public Class OracleTransaction
        Private ReadOnly _connection As OracleConnection
        Friend ReadOnly Inner As MySqlTransaction

        Friend Sub New(ByVal connection As OracleConnection, ByVal inner As MySqlTransaction)
            _connection = connection
            Me.Inner = inner
        End Sub

        Public Sub Commit()
            Inner.Commit()
            _connection.OpenTransaction = Nothing
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
            _connection.OpenTransaction = Nothing
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property OracleType As OracleType
        Public Property Size As Integer
        Public Property Value As Object

        ' The value as the Oracle type gives it: text turns into a number or a date, and a DATE
        ' keeps whole seconds only.
        Friend Function DbValue() As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            Select Case OracleType
                Case OracleType.Byte : Return Convert.ToByte(Value)
                Case OracleType.Int16 : Return Convert.ToInt16(Value)
                Case OracleType.Int32 : Return Convert.ToInt32(Value)
                Case OracleType.Double : Return Convert.ToDouble(Value)
                Case OracleType.DateTime : Return WholeSeconds(Convert.ToDateTime(Value))
                Case Else : Return Convert.ToString(Value)
            End Select
        End Function

        Friend Shared Function WholeSeconds(ByVal d As DateTime) As DateTime
            Return d.AddTicks(-(d.Ticks Mod TimeSpan.TicksPerSecond))
        End Function
    End Class

    Public Class OracleParameterCollection
        Friend ReadOnly Items As New List(Of OracleParameter)

        Public Function Add(ByVal parameterName As String, ByVal dataType As OracleType) As OracleParameter
            Return Add(parameterName, dataType, 0)
        End Function

        Public Function Add(ByVal parameterName As String, ByVal dataType As OracleType, ByVal size As Integer) As OracleParameter
            Dim p As New OracleParameter With {.ParameterName = parameterName, .OracleType = dataType, .Size = size}
            Items.Add(p)
            Return p
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable
        Private ReadOnly _connection As OracleConnection
        Private ReadOnly _text As String
        Friend ReadOnly Inner As MySqlCommand
        Public ReadOnly Property Parameters As New OracleParameterCollection
        Public Property Transaction As OracleTransaction

        Public Sub New(ByVal cmdText As String, ByVal connection As OracleConnection)
            _text = cmdText
            _connection = connection
            Inner = New MySqlCommand()
        End Sub

        Friend Sub New(ByVal inner As MySqlCommand)
            Me.Inner = inner
        End Sub

        ' ":name" becomes "@name" outside quoted text; the parameters follow by name.
        Private Function Prepared() As MySqlCommand
            Inner.CommandText = Regex.Replace(_text, "'[^']*'|:(\w+)", Function(m) If(m.Groups(1).Success, "@" & m.Groups(1).Value, m.Value))
            Inner.Connection = _connection.Inner
            Inner.Transaction = If(_connection.OpenTransaction Is Nothing, Nothing, _connection.OpenTransaction.Inner)
            Inner.Parameters.Clear()
            For Each p As OracleParameter In Parameters.Items
                Inner.Parameters.AddWithValue("@" & p.ParameterName.TrimStart(":"c), p.DbValue())
            Next
            Return Inner
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Prepared().ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return Prepared().ExecuteScalar()
        End Function

        ' The rows are read at once, so that further readers and updates can run on the same
        ' connection while this one is open, as Oracle allows.
        Public Function ExecuteReader() As OracleDataReader
            Using r As MySqlDataReader = Prepared().ExecuteReader()
                Dim names(r.FieldCount - 1) As String
                For i As Integer = 0 To r.FieldCount - 1
                    names(i) = r.GetName(i)
                Next
                Dim rows As New List(Of Object())
                Do While r.Read()
                    Dim values(r.FieldCount - 1) As Object
                    r.GetValues(values)
                    rows.Add(values)
                Loop
                Return New OracleDataReader(names, rows)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OracleDataReader
        Private ReadOnly _names() As String
        Private ReadOnly _rows As List(Of Object())
        Private _index As Integer = -1

        Friend Sub New(ByVal names() As String, ByVal rows As List(Of Object()))
            _names = names
            _rows = rows
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _names.Length
            End Get
        End Property

        Public Function Read() As Boolean
            _index += 1
            Return _index < _rows.Count
        End Function

        Public Function GetName(ByVal i As Integer) As String
            Return _names(i)
        End Function

        ''' <summary>
        ''' Before the first Read or after the last, this indexes the row list out of range and
        ''' throws ArgumentOutOfRangeException, where the real OracleDataReader throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Function GetValue(ByVal i As Integer) As Object
            Return _rows(_index)(i)
        End Function

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                For i As Integer = 0 To _names.Length - 1
                    If String.Equals(_names(i), name, StringComparison.OrdinalIgnoreCase) Then Return GetValue(i)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public Sub Close()
            _index = _rows.Count
        End Sub
    End Class

    Public Class OracleDataAdapter
        Friend ReadOnly Inner As MySqlDataAdapter
        Private _insert, _update, _delete As OracleCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Inner = New MySqlDataAdapter(selectCommandText, selectConnectionString)
            AddHandler Inner.RowUpdating, AddressOf RowUpdating
        End Sub

        ' A DATE keeps whole seconds, so a row written now still matches when it is changed later.
        ' A command builder sets the values in a handler of its own, so this one runs after it; a
        ' row with no changed value is left without a command, and skipped.
        Friend Sub RowUpdating(ByVal sender As Object, ByVal e As MySqlRowUpdatingEventArgs)
            If e.Command Is Nothing Then Return
            For Each p As MySqlParameter In e.Command.Parameters
                If TypeOf p.Value Is DateTime Then p.Value = OracleParameter.WholeSeconds(CDate(p.Value))
            Next
        End Sub

        Public Property AcceptChangesDuringFill As Boolean
            Get
                Return Inner.AcceptChangesDuringFill
            End Get
            Set(ByVal value As Boolean)
                Inner.AcceptChangesDuringFill = value
            End Set
        End Property

        Public Property InsertCommand As OracleCommand
            Get
                Return _insert
            End Get
            Set(ByVal value As OracleCommand)
                _insert = value
                ' The real adapter accepts Nothing for this command, but this setter reads
                ' value.Inner, so it needs a command; the same holds for UpdateCommand and
                ' DeleteCommand.
                Inner.InsertCommand = value.Inner
            End Set
        End Property

        Public Property UpdateCommand As OracleCommand
            Get
                Return _update
            End Get
            Set(ByVal value As OracleCommand)
                _update = value
                Inner.UpdateCommand = value.Inner
            End Set
        End Property

        Public Property DeleteCommand As OracleCommand
            Get
                Return _delete
            End Get
            Set(ByVal value As OracleCommand)
                _delete = value
                Inner.DeleteCommand = value.Inner
            End Set
        End Property

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Inner.Fill(dataSet, srcTable)
        End Function

        Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Inner.Update(dataSet, srcTable)
        End Function
    End Class

    Public Class OracleCommandBuilder
        Private ReadOnly _inner As MySqlCommandBuilder

        Public Sub New(ByVal adapter As OracleDataAdapter)
            _inner = New MySqlCommandBuilder(adapter.Inner)
            RemoveHandler adapter.Inner.RowUpdating, AddressOf adapter.RowUpdating
            AddHandler adapter.Inner.RowUpdating, AddressOf adapter.RowUpdating
        End Sub

        Public Function GetInsertCommand() As OracleCommand
            Return New OracleCommand(_inner.GetInsertCommand())
        End Function

        Public Function GetUpdateCommand() As OracleCommand
            Return New OracleCommand(_inner.GetUpdateCommand())
        End Function

        Public Function GetDeleteCommand() As OracleCommand
            Return New OracleCommand(_inner.GetDeleteCommand())
        End Function
    End Class

End Namespace
