' Does the host's part and no more: the active map view of a stand-in GeoMedia Application shows
' the GeoJSON files named on the command line, then the export command starts as the host starts it.
'   --legend          selects the legend entry of the files' feature class
'   --select N[,N...] selects those records (1-based), each as a GeometryObject
'   --select all      selects the whole feature class as one RecordsetObject
Imports Intergraph.GeoMedia.GeoMedia
Imports Intergraph.GeoMedia.PClient

Module Program

    <STAThread>
    Sub Main(ByVal args() As String)
        Dim app As New Application
        Dim features As New Recordset
        features.AddField("ID", 4)
        features.AddField("Name", 10)
        features.AddField("Geometry", 33)
        Dim entry As New LegendEntry With {.Type = "RecordLegendEntry", .Recordset = features}
        Dim selection As String = Nothing
        Dim i As Integer = 0
        Do While i < args.Length
            If args(i) = "--legend" Then
                entry.Selected = True
            ElseIf args(i) = "--select" Then
                i += 1
                selection = args(i)
            Else
                Dim storage As Object = Nothing
                Call New GeometryStorageService().GeometryToStorage(ObleRa.GM2GeoJSON2GM.GeojsonObject2Geometry(IO.File.ReadAllText(args(i))), storage)
                features.AddRecord(features.RecordCount + 1, IO.Path.GetFileNameWithoutExtension(args(i)), storage)
            End If
            i += 1
        Loop
        app.ActiveWindow.MapView.Legend.LegendEntries.Add(entry)

        Dim selected As Collection = app.ActiveWindow.MapView.MapViewSelectedObjects
        If selection = "all" Then
            selected.Add(New SelectedObject With {.Type = "RecordsetObject", .Recordset = features, .GeometryFieldName = "Geometry"})
        ElseIf selection IsNot Nothing Then
            For Each number As String In selection.Split(","c)
                features.MoveFirst()
                For n As Integer = 2 To CInt(number)
                    features.MoveNext()
                Next
                selected.Add(New SelectedObject With {.Type = "GeometryObject", .Recordset = features, .GeometryFieldName = "Geometry", .Bookmark = features.Bookmark})
            Next
        End If

        Dim command As Object = CreateObject("ObleRa.GM2GeoJSON")
        command.Initialize(app, Nothing)
        If command.CanEnable() Then command.Activate()
        ' Terminate is not called: it releases the host's COM Application with
        ' Marshal.ReleaseComObject, which Mono refuses for this stand-in, no COM object.
    End Sub

End Module
