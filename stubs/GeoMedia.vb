' Stand-in for the GeoMedia host application, which loads ObleRa and is not rebuilt here: only
' the members that ObleRa's dialog reaches, as plain holders that the caller fills.
Imports System.Windows.Forms

Namespace Intergraph.GeoMedia.GeoMedia

    Public Class Application
        Public ReadOnly Property ActiveWindow As New MapWindow

        Public Sub BeginWaitCursor()
            Cursor.Current = Cursors.WaitCursor
        End Sub

        Public Sub EndWaitCursor()
            Cursor.Current = Cursors.Default
        End Sub
    End Class

    Public Class MapWindow
        Public ReadOnly Property MapView As New MapView
    End Class

    Public Class MapView
        Public ReadOnly Property Legend As New Legend
        ''' <summary>The selected objects, 1-based.</summary>
        Public ReadOnly Property MapViewSelectedObjects As New Collection
    End Class

    Public Class Legend
        Public ReadOnly Property LegendEntries As New Collection
    End Class

    Public Class LegendEntry
        Private loaded As Boolean

        ''' <summary>For example "RecordLegendEntry".</summary>
        Public Property [Type] As String
        Public Property Selected As Boolean
        Public Property Recordset As Recordset
        Public ReadOnly Property DisplayEntries As New Collection

        Public ReadOnly Property InputRecordset As Recordset
            Get
                Return Recordset
            End Get
        End Property

        Public Sub LoadData()
            loaded = True
        End Sub

        ''' <summary>Known once LoadData has run: the name of the recordset's geometry field.</summary>
        Public ReadOnly Property GeometryFieldName As String
            Get
                If Not loaded Then Return ""
                For i As Integer = 0 To Recordset.GFields.Count - 1
                    If Recordset.GFields(i).Type = 32 Or Recordset.GFields(i).Type = 33 Then Return Recordset.GFields(i).Name
                Next
                Return ""
            End Get
        End Property
    End Class

    Public Class SelectedObject
        ''' <summary>"GeometryObject" or "RecordsetObject".</summary>
        Public Property [Type] As String
        Public Property Recordset As Recordset
        Public Property GeometryFieldName As String
        Public Property Bookmark As Object
    End Class

End Namespace
