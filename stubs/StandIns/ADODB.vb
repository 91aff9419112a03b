' Stand-in for the COM library ADODB, which this machine lacks, with only what the updater calls.
' The Access providers open the frontend file, which here is a SQLite database; the SQL Server
' providers go to the SQL Server stand-in (SqlServerStandIn). Failures are exceptions.
Namespace ADODB

    Public Enum ConnectModeEnum
        adModeRead = 1
    End Enum

    Public Enum CursorLocationEnum
        adUseClient = 3
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection
        ''' <summary>
        ''' CursorLocation, Mode and both timeouts are only stored and nothing here reads them,
        ''' whereas ADO applies them to the connection.
        ''' </summary>
        Public Property CursorLocation As Integer
        Public Property Mode As ConnectModeEnum
        Public Property CommandTimeout As Integer
        Public Property ConnectionTimeout As Integer
        Public ReadOnly Property State As ObjectStateEnum

        Private mDatenbank As SqliteConnection
        Private mInstanzOrdner As String

        Public Sub Open(ByVal ConnectionString As String, Optional ByVal UserID As String = "", Optional ByVal Password As String = "")
            Dim teile = SqlServerStandIn.Verbindungsteile(ConnectionString)
            Dim provider As String = Nothing
            teile.TryGetValue("Provider", provider)
            Select Case If(provider, "").ToUpperInvariant()
                Case "MICROSOFT.JET.OLEDB.4.0", "MICROSOFT.ACE.OLEDB.12.0"
                    mDatenbank = SqlServerStandIn.DateiOeffnen(teile("Data Source"))
                Case "SQLNCLI", "SQLNCLI10", "SQLNCLI11"
                    mInstanzOrdner = SqlServerStandIn.InstanzOrdner(teile("Data Source"))
                    mDatenbank = SqlServerStandIn.Anmelden(mInstanzOrdner, teile, If(UserID, ""), If(Password, ""))
                Case Else
                    Throw New InvalidOperationException("Provider cannot be found. It may not be properly installed: " & provider)
            End Select
            _State = ObjectStateEnum.adStateOpen
        End Sub

        ''' <summary>
        ''' RecordsAffected and Options are ignored: RecordsAffected is never set, unlike ADO, which
        ''' fills it with the row count.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            If mDatenbank Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            ' A SQL Server login without Initial Catalog leaves mDatenbank Nothing while State
            ' says open, so Execute throws above, whereas ADO would run against the login's
            ' default database.
            If mInstanzOrdner Is Nothing Then Return New Recordset(SqlServerStandIn.Abfrage(mDatenbank, CommandText))
            Return New Recordset(SqlServerStandIn.Ausfuehren(mInstanzOrdner, mDatenbank, CommandText))
        End Function

        Public Sub Close()
            If mDatenbank IsNot Nothing Then mDatenbank.Dispose()
            mDatenbank = Nothing
            _State = ObjectStateEnum.adStateClosed
        End Sub
    End Class

    Public Class Recordset
        Private ReadOnly mTabelle As DataTable
        Private mPosition As Integer

        Friend Sub New(ByVal tabelle As DataTable)
            mTabelle = tabelle
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return mPosition >= mTabelle.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(mTabelle, mPosition)
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            mPosition += 1
        End Sub

        ''' <summary>
        ''' Empty here: rows stay readable after Close, unlike ADO, where using a closed Recordset
        ''' raises an error.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly mTabelle As DataTable
        Private ReadOnly mPosition As Integer

        Friend Sub New(ByVal tabelle As DataTable, ByVal position As Integer)
            mTabelle = tabelle
            mPosition = position
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Dim spalte As DataColumn
                If TypeOf Index Is String Then
                    spalte = mTabelle.Columns(CStr(Index))
                Else
                    spalte = mTabelle.Columns(CInt(Index))
                End If
                If spalte Is Nothing Then Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & Index.ToString)
                Return New Field(spalte.ColumnName, If(mPosition < mTabelle.Rows.Count, mTabelle.Rows(mPosition)(spalte), Nothing))
            End Get
        End Property
    End Class

    Public Class Field
        Public ReadOnly Property Name As String
        Private ReadOnly mWert As Object

        Friend Sub New(ByVal name As String, ByVal wert As Object)
            Me.Name = name
            mWert = wert
        End Sub

        Public ReadOnly Property Value As Object
            Get
                If mWert Is Nothing Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                Return mWert
            End Get
        End Property
    End Class

End Namespace
