' Stand-in for the GeoMedia host's recordsets: only the members that ObleRa calls, plus
' AddField and AddRecord, with which the caller fills it.
Namespace Intergraph.GeoMedia.GeoMedia

    Public Class Recordset
        Private ReadOnly records As New List(Of Object())
        Private position As Integer

        Public ReadOnly Property GFields As New GFields

        ''' <summary>Field Type codes: 1 Boolean, 2-7 numbers, 8 date, 10 text, 11 binary, 12 memo,
        ''' 15 GUID, 32 and 33 geometry.</summary>
        Public Sub AddField(ByVal Name As String, ByVal FieldType As Integer)
            GFields.Add(New GField(Me, GFields.Count, Name, FieldType))
        End Sub

        Public Sub AddRecord(ByVal ParamArray Values() As Object)
            records.Add(Values)
        End Sub

        Default Public ReadOnly Property Item(ByVal Name As Object) As GField
            Get
                Return GFields(Name)
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return records.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return position >= records.Count
            End Get
        End Property

        Public Sub MoveFirst()
            position = 0
        End Sub

        Public Sub MoveLast()
            position = Math.Max(records.Count - 1, 0)
        End Sub

        Public Sub MoveNext()
            position += 1
        End Sub

        ''' <summary>The current record; setting it moves there.</summary>
        Public Property Bookmark As Object
            Get
                Return position
            End Get
            Set(ByVal value As Object)
                position = CInt(value)
            End Set
        End Property

        Friend Function CurrentValue(ByVal FieldIndex As Integer) As Object
            Dim record As Object() = records(position)
            If FieldIndex >= record.Length OrElse record(FieldIndex) Is Nothing Then Return DBNull.Value
            Return record(FieldIndex)
        End Function
    End Class

    Public Class GFields
        Private ReadOnly fields As New List(Of GField)

        Friend Sub Add(ByVal Field As GField)
            fields.Add(Field)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return fields.Count
            End Get
        End Property

        ''' <summary>A field by its 0-based index or by its name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As GField
            Get
                If TypeOf Index Is String Then
                    Return fields.Find(Function(f) String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                End If
                Return fields(CInt(Index))
            End Get
        End Property
    End Class

    Public Class GField
        Private ReadOnly recordset As Recordset
        Private ReadOnly fieldIndex As Integer

        Friend Sub New(ByVal OwnerRecordset As Recordset, ByVal OwnerIndex As Integer, ByVal FieldName As String, ByVal FieldType As Integer)
            recordset = OwnerRecordset
            fieldIndex = OwnerIndex
            Name = FieldName
            [Type] = FieldType
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property [Type] As Integer

        ''' <summary>The value in the current record; DBNull where it has none.</summary>
        Public ReadOnly Property Value As Object
            Get
                Return recordset.CurrentValue(fieldIndex)
            End Get
        End Property
    End Class

End Namespace
