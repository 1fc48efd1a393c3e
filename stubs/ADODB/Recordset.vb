' Stand-in for Microsoft's ADO (ADODB), a COM library that no registry serves and that cannot run
' here. It keeps a recordset in memory, with only the members that CalneDex and its callers use.

Public Enum DataTypeEnum
    adInteger
    adVarChar
End Enum

Public Class Recordset
    Private ReadOnly m_Rows As New List(Of Object())
    Private m_Position As Integer

    Public ReadOnly Property Fields As New Fields(Me)

    Public ReadOnly Property EOF As Boolean
        Get
            Return m_Position >= m_Rows.Count
        End Get
    End Property

    Public Sub Open()
        'A recordset made in memory starts empty, at EOF
        m_Rows.Clear()
        m_Position = 0
    End Sub

    Public Sub AddNew(ByVal FieldList As Object, ByVal Values As Object)
        'Adds and saves a row in one call; a field that is given no value holds DBNull.Value
        Dim row(Fields.Count - 1) As Object
        Dim i As Integer
        For i = 0 To row.Length - 1
            row(i) = DBNull.Value
        Next
        For i = 0 To UBound(FieldList)
            row(Fields.IndexOf(FieldList(i))) = Values(i)
        Next
        m_Rows.Add(row)
        m_Position = m_Rows.Count - 1
    End Sub

    Public Sub MoveFirst()
        m_Position = 0
    End Sub

    Public Sub MoveNext()
        m_Position += 1
    End Sub

    Friend Function CurrentValue(ByVal index As Integer) As Object
        If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True (3021)")
        Return m_Rows(m_Position)(index)
    End Function
End Class

Public Class Fields
    Private ReadOnly m_Recordset As Recordset
    Private ReadOnly m_Fields As New List(Of Field)

    Friend Sub New(ByVal recordset As Recordset)
        m_Recordset = recordset
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return m_Fields.Count
        End Get
    End Property

    ''' <summary>
    ''' A field by position, or by name without regard to case.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Return m_Fields(IndexOf(Index))
        End Get
    End Property

    Public Sub Append(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal DefinedSize As Integer)
        m_Fields.Add(New Field(m_Recordset, m_Fields.Count, Name, DefinedSize))
    End Sub

    Friend Function IndexOf(ByVal Index As Object) As Integer
        If Not TypeOf Index Is String Then Return CInt(Index)
        Dim found As Integer = m_Fields.FindIndex(Function(f) String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
        If found < 0 Then Throw New ArgumentException("Item cannot be found in the collection: " & CStr(Index))
        Return found
    End Function
End Class

Public Class Field
    Private ReadOnly m_Recordset As Recordset
    Private ReadOnly m_Index As Integer

    Friend Sub New(ByVal recordset As Recordset, ByVal index As Integer, ByVal name As String, ByVal definedSize As Integer)
        m_Recordset = recordset
        m_Index = index
        Me.Name = name
        Me.DefinedSize = definedSize
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property DefinedSize As Integer

    ''' <summary>
    ''' The field's value in the current row; reading it at EOF raises an error, as in ADO.
    ''' </summary>
    Public ReadOnly Property Value As Object
        Get
            Return m_Recordset.CurrentValue(m_Index)
        End Get
    End Property
End Class
