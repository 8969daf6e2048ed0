' Stand-in for ADO's Recordset (ADODB), a Windows COM component that no registry serves for Mono.
' An in-memory, disconnected recordset with only the members that GetDataByWs.DataTableToRecordSet
' calls and those that its callers need to read the rows back.

Public Enum DataTypeEnum
    adInteger = 3
    adSingle = 4
    adDouble = 5
    adDate = 7
    adBoolean = 11
    adVariant = 12
    adVarWChar = 202
End Enum

Public Enum FieldAttributeEnum
    adFldIsNullable = &H20
End Enum

Public Enum CursorTypeEnum
    adOpenUnspecified = -1
End Enum

Public Enum LockTypeEnum
    adLockUnspecified = -1
End Enum

Public Enum CommandTypeEnum
    adCmdUnspecified = -1
End Enum

Public Class Recordset
    Private ReadOnly m_Rows As New List(Of Object())
    Private m_NewRow As Object()
    Private m_Position As Integer
    Private ReadOnly m_Fields As Fields

    Public Sub New()
        m_Fields = New Fields(Me)
    End Sub

    Public ReadOnly Property Fields() As Fields
        Get
            Return m_Fields
        End Get
    End Property

    Public ReadOnly Property RecordCount() As Integer
        Get
            Return m_Rows.Count
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return m_Position >= m_Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Every argument is ignored and only the position is reset, whereas ADO's Open uses its source
    ''' and connection.
    ''' </summary>
    Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum, ByVal Options As CommandTypeEnum)
        m_Position = 0
    End Sub

    ' Starts a new row; the values set through Fields go into it until Update keeps it.
    Public Sub AddNew(ByVal FieldList As Object, ByVal Values As Object)
        ' FieldList and Values are ignored here, whereas ADO fills the new row from them.
        m_NewRow = New Object(m_Fields.Count - 1) {}
    End Sub

    Public Sub Update(ByVal FieldList As Object, ByVal Values As Object)
        If m_NewRow Is Nothing Then Return
        m_Rows.Add(m_NewRow)
        m_Position = m_Rows.Count - 1
        m_NewRow = Nothing
    End Sub

    Public Sub MoveFirst()
        m_Position = 0
    End Sub

    Public Sub MoveNext()
        ' Moving past the last row raises no error, unlike ADO, which raises one when EOF is
        ' already true.
        m_Position += 1
    End Sub

    Friend Property Value(ByVal Index As Integer) As Object
        Get
            If m_NewRow IsNot Nothing Then Return m_NewRow(Index)
            Return m_Rows(m_Position)(Index)
        End Get
        Set(ByVal NewValue As Object)
            If m_NewRow IsNot Nothing Then
                m_NewRow(Index) = NewValue
            Else
                m_Rows(m_Position)(Index) = NewValue
            End If
        End Set
    End Property
End Class

Public Class Fields
    Private ReadOnly m_Recordset As Recordset
    Private ReadOnly m_Fields As New List(Of Field)

    Friend Sub New(ByVal Owner As Recordset)
        m_Recordset = Owner
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Fields.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Field
        Get
            Return m_Fields(Index)
        End Get
    End Property

    Public Sub Append(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal DefinedSize As Integer, ByVal Attrib As FieldAttributeEnum)
        ' Type, DefinedSize and Attrib are dropped, whereas ADO keeps them on the new field.
        m_Fields.Add(New Field(m_Recordset, m_Fields.Count, Name))
    End Sub
End Class

Public Class Field
    Private ReadOnly m_Recordset As Recordset
    Private ReadOnly m_Index As Integer
    Private ReadOnly m_Name As String

    Friend Sub New(ByVal Owner As Recordset, ByVal Index As Integer, ByVal Name As String)
        m_Recordset = Owner
        m_Index = Index
        m_Name = Name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public Property Value() As Object
        Get
            Return m_Recordset.Value(m_Index)
        End Get
        Set(ByVal NewValue As Object)
            m_Recordset.Value(m_Index) = NewValue
        End Set
    End Property
End Class
